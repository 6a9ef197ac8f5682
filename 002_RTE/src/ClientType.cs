/*
 * Converts values between server objects and an XML element form. FromObject picks a subclass for
 * a runtime object, and ParseXmlElement picks one from an element's t attribute. Each subclass
 * writes itself back with FormatElement, or builds a requested .NET type with ChangeToType. Both
 * factories recurse through arrays and complex values, so a tree of values is converted depth
 * first.
 */
using System;
using System.Collections;
using RTE.Impl;
using System.Xml;

namespace RTE
{
	/// <summary>
	/// 变量类型转换成客户端相对应类型。
	/// </summary>
	internal abstract class ClientType
	{
		protected internal abstract object ChangeToType(Type t);

		protected internal abstract void FormatElement(XmlElement e);

		public static bool IsInterface(Type type, Type inType)
		{
			if (!inType.IsInterface)
				throw new ArgumentException("inType is not typeof(interface)", "inType");
			return inType.IsAssignableFrom(type);
		}

		public string DebugToXml()
		{
			XmlDocument doc = new XmlDocument();
			// The temporary root gets the t attribute and any child i elements, and the whole
			// document text, root included, is returned.
			doc.LoadXml("<ToXml/>");
			this.FormatElement(doc.DocumentElement);
			return doc.InnerXml;
		}

		public static ClientType ParseXmlElement(XmlElement e)
		{
			if (e == null) throw new ArgumentNullException("e");

			if (!e.HasAttribute("t")) throw new Exception("element.@t not found");
			// The t attribute alone selects the subclass, and both "undefined" and "null" produce
			// ClientNull.
			switch (e.GetAttribute("t"))
			{
				case "undefined" : return new ClientNull();
				case "null" : return new ClientNull();
				case "boolean" : return new ClientBoolean(e);
				case "number" : return new ClientNumber(e);
				case "string" : return new ClientString(e);
				case "datetime" : return new ClientDateTime(e);
				case "array" : return new ClientArray(e);
				case "complex" : return new ClientComplex(e);
				default : throw new Exception("unknown @t : " + e.GetAttribute("t") + e.OwnerDocument.InnerXml);
			}
		}

		public static ClientType FromObject(object obj)
		{
			if (obj == null) return new ClientNull();
			Type t = obj.GetType();
			// The order matters because string, bool and enums also implement IConvertible;
			// reaching that branch would turn "5" into 5.0, true into 1.0 and an enum into its
			// underlying number.
			if (t == typeof(string)) return new ClientString((string)obj);
			if (t == typeof(bool)) return new ClientBoolean((bool)obj);
			if (t == typeof(DateTime)) return new ClientDateTime((DateTime)obj);
			if (t.IsEnum) return new ClientComplex(obj);
			if (t == typeof(Guid)) return new ClientString(obj.ToString());
			
			if (obj is IConvertible)
			{
				try
				{
					double d = ((IConvertible)obj).ToDouble(null);
					return new ClientNumber(d);
				}
				catch { }
			}
			if (obj is ICustomClientType) return new ClientComplex(obj);
			// Dictionaries are tested before ICollection because they are collections too, and
			// this branch keeps their keys.
			if (obj is IDictionary) return new ClientComplex(obj);
			if (obj is ICollection) return new ClientArray((ICollection)obj);
			if (obj is IEnumerable || obj is IEnumerator) return FromIEnum(obj);
			
			return new ClientComplex(obj);
		}


		private static ClientType FromIEnum(object obj)
		{
			ArrayList al = new ArrayList();
			// An IEnumerator argument is read from its current position and left exhausted, while
			// an IEnumerable gets a fresh enumerator.
			IEnumerator e = obj as IEnumerator;
			if (e == null)
				e = ((IEnumerable)obj).GetEnumerator();
			while(e.MoveNext())
			{
				al.Add(e.Current);
			}
			return new ClientArray(al);
		}



	}
}
