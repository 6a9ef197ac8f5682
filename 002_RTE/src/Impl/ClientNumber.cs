using System;
using System.Xml;
using System.Globalization;


namespace RTE.Impl
{
	internal class ClientNumber : ClientType
	{
		private double v;

		internal ClientNumber(XmlElement e)
		{
			// Parsed and written with the invariant culture, so the server culture
			// does not change the text format.
			v = double.Parse(e.GetAttribute("v"), CultureInfo.InvariantCulture);
		}

		internal ClientNumber(double d)
		{
			v = d;
		}

		protected internal override object ChangeToType(Type t)
		{
			if (t == null) throw new ArgumentNullException("t");
			
			if (t == typeof(ClientType)) return this;
			
			// Converting to object returns the boxed double, not the original numeric type.
			if (t == typeof(object)) return v;
			return Convert.ChangeType(v, t);
		}

		protected internal override void FormatElement(XmlElement e)
		{
			if (e == null) throw new ArgumentNullException("e");
			
			e.SetAttribute("t", "number");
			e.SetAttribute("v", v.ToString(CultureInfo.InvariantCulture));
		}

	}
}
