/*
 * Holds a date and time that is sent as milliseconds from the Unix epoch expressed in local time,
 * and writes both its ticks and that millisecond offset back.
 */
using System;
using System.Xml;



namespace RTE.Impl
{
	internal class ClientDateTime : ClientType
	{
		private DateTime v;

		internal ClientDateTime(XmlElement e)
		{
			// A v of 1000 gives one second after the local-time epoch; the text is parsed with the
			// current culture.
			v = new DateTime(1970,1,1).ToLocalTime()+TimeSpan.FromMilliseconds( double.Parse(e.GetAttribute("v")) );
		}

		internal ClientDateTime(DateTime dt)
		{
			v = dt;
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
			
			e.SetAttribute("t", "datetime");
			e.SetAttribute("ticks", v.Ticks.ToString());
			e.SetAttribute("v", (v - new DateTime(1970,1,1).ToLocalTime()).TotalMilliseconds.ToString());
		}

	}
}
