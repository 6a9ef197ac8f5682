/*
 * Holds a boolean that comes from a v attribute or a bool value, and writes it back as True or
 * False.
 */
using System;
using System.Xml;

namespace RTE.Impl
{
	internal class ClientBoolean : ClientType
	{
		private bool v;

		internal ClientBoolean(XmlElement e)
		{
			// Matching ignores case, so the True written by FormatElement parses back; 1 and -1
			// both mean true, and any other text throws.
			switch (e.GetAttribute("v").ToLower())
			{
				case "true" : v = true; return;
				case "1" : v = true; return;
				case "-1" : v = true; return;
				case "false" : v = false; return;
				case "0" : v = false; return;
			}
			throw new ArgumentException("invalid boolean expression:" + e.GetAttribute("v"));
		}

		internal ClientBoolean(bool b)
		{
			v = b;
		}

		protected internal override object ChangeToType(Type t)
		{
			if (t == null) throw new ArgumentNullException("t");
			
			if (t == typeof(ClientType)) return this;
			
			if (t == typeof(object)) return v;
			return Convert.ChangeType(v, t);
		}

		protected internal override void FormatElement(XmlElement e)
		{
			if (e == null) throw new ArgumentNullException("e");
			
			e.SetAttribute("t", "boolean");
			e.SetAttribute("v", v.ToString());
		}

	}
}
