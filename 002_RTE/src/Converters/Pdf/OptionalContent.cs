/*
 * Builds optional-content dictionaries. OptionalContentMembership stores its groups, a visibility
 * policy and a visibility expression under the OCGs, P and VE keys. PrintState and ViewState each
 * expose two shared static instances, ON and OFF, whose state is kept as a name entry. Every
 * getter falls back to a default when its key is missing.
 */
using System;
using System.Collections;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// OptionalContent
	/// </summary>
	internal class OptionalContentMembership:OptionaContent
	{
		public OptionalContentMembership():base("OCMD"){}
		

		/// <summary>
		/// Accessor method for Hashtable.Item.
		/// </summary>
		public PdfArray OptionalContentGrups 
		{
			get
			{
				return this["OCGs"] as PdfArray;
			}
			set
			{
				this["OCGs"] = value;
			}
		}

		/// <summary>
		/// Accessor method for Hashtable.Item.
		/// </summary>
		public VisibilityPolicy VisibilityPolicy 
		{
			get
			{
				PdfName policy = this["P"] as PdfName;
				if (policy != null)
				{
					// Enum.Parse throws if the stored name is not a VisibilityPolicy member.
					return (VisibilityPolicy)Enum.Parse(typeof(VisibilityPolicy), policy.Name);
				}
				else
				{
					// A missing P entry reads as AnyOn, though nothing is written to the
					// dictionary.
					return VisibilityPolicy.AnyOn;
				}
			}

			set
			{
				this["P"] = new PdfName(value.ToString());
			}
		}



		public VisibilityExpression VisibilityExpression 
		{
			get
			{
				return this["VE"] as VisibilityExpression;
			}
			set
			{
				this["VE"] = value;
			}
		}

	}




	internal class PrintState : PdfDictionary
	{
		/// <summary>
		/// These instances are shared by every user, and Value has a public setter, so assigning it
		/// on ON or OFF changes that instance for all holders.
		/// </summary>
		public static readonly PrintState ON = new PrintState(Switch.ON);
		public static readonly PrintState OFF = new PrintState(Switch.OFF);

		private PrintState(Switch value)
			: base()
		{
			Value = value;
		}

		public Switch Value 
		{
			get
			{
				PdfName viewState = this["PrintState"] as PdfName;
				if(viewState != null)
				{
					
					return (Switch)Enum.Parse(typeof(Switch), viewState.Name);
				}
				// A missing PrintState entry reads as OFF.
				return Switch.OFF;
			}
			set
			{
				this["PrintState"] = new PdfName(value.ToString());
			}
		}

		public string Subtype 
		{
			get
			{
				PdfName ocgName = this["Subtype"] as PdfName;
				if(ocgName != null)
				{
					return ocgName.Value; 
				} 
				// A missing Subtype entry reads as an empty string.
				return string.Empty;
			}
			set
			{
				this["Subtype"] = new PdfName(value);
			}
		}
	}

	internal class ViewState : PdfDictionary
	{
		public static readonly ViewState ON = new ViewState(Switch.ON);
		public static readonly ViewState OFF = new ViewState(Switch.OFF);

		private ViewState(Switch value)
			: base()
		{
			Value = value;
		}

		public Switch Value 
		{
			get
			{
				PdfName viewState = this["ViewState"] as PdfName;
				if(viewState != null)
				{
					
					return (Switch)Enum.Parse(typeof(Switch), viewState.Name);
				}
				// A missing ViewState entry reads as OFF.
				return Switch.OFF;
			}
			set
			{
				this["ViewState"] = new PdfName(value.ToString());
			}
		}
	}
}
