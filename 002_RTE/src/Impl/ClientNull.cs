/*
 * Represents null, and ChangeToType returns null for every target except ClientType, value types
 * included.
 */
using System;
using System.Xml;

namespace RTE.Impl
{
	internal class ClientNull : ClientType
	{
		public ClientNull()
		{
		}

		protected internal override object ChangeToType(Type t)
		{
			if (t == null) throw new ArgumentNullException("t");
			
			if (t == typeof(ClientType)) return this;
			
			return null;
		}

		protected internal override void FormatElement(XmlElement e)
		{
			if (e == null) throw new ArgumentNullException("e");
			
			e.SetAttribute("t", "null");
		}

	}
}
