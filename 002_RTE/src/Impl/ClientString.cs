/*
 * Holds text and turns it into the requested type by trying an enum parse, then the type's
 * TypeConverter, then Convert.ChangeType.
 */
using System;
using System.Xml;
using System.ComponentModel;


namespace RTE.Impl
{
	internal class ClientString : ClientType
	{
		private string v;

		internal ClientString(XmlElement e)
		{
			v = e.GetAttribute("v");
		}

		internal ClientString(string s)
		{
			v = s;
		}

		protected internal override object ChangeToType(Type t)
		{
			if (t == null) throw new ArgumentNullException("t");
			
			if (t == typeof(ClientType)) return this;
			
			if (t == typeof(object)) return v;
			
			if (t.IsEnum)
				return Enum.Parse(t, v, true);
			
			TypeConverter converter = null;
			try
			{
				// Any error while looking up a converter is swallowed, and the conversion falls
				// through to Convert.ChangeType.
				converter = TypeDescriptor.GetConverter(t);
			}
			catch
			{
			}
			if (converter != null)
			{
				if (converter.CanConvertFrom(typeof(string)))
					return converter.ConvertFromString(v);
			}
			return Convert.ChangeType(v, t);
		}

		protected internal override void FormatElement(XmlElement e)
		{
			if (e == null) throw new ArgumentNullException("e");
			
			e.SetAttribute("t", "string");
			e.SetAttribute("v", v);
		}

	}
}
