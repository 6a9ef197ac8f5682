/*
 * Models PDF action dictionaries typed Action, with the subtype stored under S. Next and
 * NextActions share the Next key, so setting one replaces the other. Each getter returns null when
 * the stored value is the other type. URIAction stores its target under URI as a string.
 */
using System;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// PDF action object. See PDF Reference for more detail.
	/// </summary>
	public class PdfAction:PdfDictionary
	{
		public PdfAction():base("Action")
		{
		}

		public PdfAction(string subtype):base("Action")
		{
			this["S"]=new PdfName(subtype);
		}

		public PdfAction Next
		{
			get
			{
				return this["Next"] as PdfAction;
			}
			set
			{
				this["Next"]=value;
			}
		}

		public PdfArray NextActions
		{
			get
			{
				return this["Next"] as PdfArray;
			}
			set
			{
				this["Next"]=value;
			}
		}
	}

	
	
	//uri
	internal class URIAction:PdfAction
	{
		public URIAction():base("URI"){}
		
		public URIAction(string uri):this()
		{
			URI=uri;
		}

		public string URI
		{
			get
			{		
				PdfString str=this["URI"] as PdfString;
				if(str!=null)
				{
					return str.Text;
				}
				return string.Empty;
			}
			set
			{
				this["URI"]=new PdfString(value);
			}
		}

		public bool IsMap
		{
			get
			{		
				PdfBoolean b=this["IsMap"] as PdfBoolean;
				if(b!=null)
				{
					return b.Value;
				}
				// A missing IsMap entry reads as false.
				return false;
			}
			set
			{
				this["IsMap"]=new PdfBoolean(value);
			}
		}
	}
}
