/*
 * Holds a list of converted items, built from the child elements of an array element or from each
 * member of a collection. ChangeToType rebuilds them as a one-dimensional array or an IList
 * instance and converts each item to the element type.
 */
using System;
using System.Xml;
using System.Collections;
using System.ComponentModel;
using System.Reflection;


namespace RTE.Impl
{
	internal class ClientArray : ClientType
	{
		private ArrayList al = new ArrayList();

		internal ClientArray(XmlElement e)
		{
			// Every child element is read in document order and must carry a t attribute.
			XmlNodeList nodes = e.SelectNodes("*");
			foreach(XmlElement i in nodes)
			{
				al.Add( ClientType.ParseXmlElement(i) );
			}
		}

		internal ClientArray(ICollection ic)
		{
			foreach(object i in ic)
			{
				al.Add(ClientType.FromObject(i));
			}
		}

		protected internal override object ChangeToType(Type t)
		{
			if (t == null) throw new ArgumentNullException("t");
			
			if (t == typeof(ClientType)) return this;
			// A plain object target yields an ArrayList, whose object indexer lets each item take
			// its own default form.
			if (t == typeof(object)) return this.ChangeToType(typeof(ArrayList));
			
			if (t.IsArray)
			{
				if (t.GetArrayRank()!=1) throw new Exception("cant convert ClientArray to:" + t.FullName + "\nthetype.Rank > 1");
				Type itemType = t.GetElementType();
				Array array = Array.CreateInstance(itemType, al.Count);
				for(int i=0; i<al.Count; i++)
				{
					array.SetValue(((ClientType)al[i]).ChangeToType(itemType), i);
				}
				return array;
			}
			else if ( ClientType.IsInterface(t, typeof(IList)) )
			{
				Type itemType = GetIListItemType(t);
				if (itemType == null) itemType = typeof(object);
				// The list type needs a public parameterless constructor; for List<int>, the
				// Item(int) indexer gives int as the item type.
				IList il = (IList)Activator.CreateInstance(t);
				for(int i=0; i<al.Count; i++)
				{
					il.Add(((ClientType)al[i]).ChangeToType(itemType));
				}
				return il;
			}
			else
				throw new Exception("cant convert ClientArray to:" + t.FullName + "\nthetype is not Array or IList");
		}

		private static Type GetIListItemType(Type t)
		{
			PropertyInfo pi = t.GetProperty("Item", new Type[] { typeof(int) });
			if (pi == null) return null;
			return pi.PropertyType;
		}

		protected internal override void FormatElement(XmlElement e)
		{
			if (e == null) throw new ArgumentNullException("e");
			
			e.SetAttribute("t", "array");
			foreach(ClientType i in al)
			{
				XmlElement ci = e.OwnerDocument.CreateElement("i");
				e.AppendChild(ci);
				i.FormatElement(ci);
			}

		}

	}
}
