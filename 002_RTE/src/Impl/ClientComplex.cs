/*
 * Represents an object as a table of named ClientType values. The table is filled from an
 * element's children, a custom value provider, a dictionary, or the object's public properties and
 * fields. ChangeToType builds a new instance of the target type and writes the table back through
 * the same routes, in that order. FormatElement emits one i element per key, or a plain string for
 * an enum.
 */
using System;
using System.Collections;
using System.Xml;
using System.ComponentModel;
using System.Reflection;
using System.Xml.Serialization;
using System.Runtime.Serialization;


namespace RTE.Impl
{
	internal class ClientComplex : ClientType
	{
		private object serverobj = null;
		/// <summary>
		/// Keys are p attribute values or member names, and each value is a ClientType.
		/// </summary>
		private Hashtable ht = new Hashtable();

		internal ClientComplex(XmlElement e)
		{
			XmlNodeList nodes = e.SelectNodes("*");
			foreach(XmlElement i in nodes)
			{
				// Hashtable.Add throws if two children share the same p value.
				ht.Add( i.GetAttribute("p"), ClientType.ParseXmlElement(i) );
			}
		}

		internal ClientComplex(object o)
		{
			serverobj = o;
			Type t = o.GetType();

			if (o is ICustomClientType)
			{
				ICustomClientType ca = (ICustomClientType)o;
				Hashtable inht = ca.GetCustomValues();
				foreach(string k in inht.Keys)
				{
					ht.Add( k, ClientType.FromObject(inht[k]) );
				}
				return;
			}

			if (o is IDictionary)
			{
				IDictionary dic = (IDictionary)o;
				foreach(object k in dic.Keys)
				{
					// Keys are turned into strings, so keys with the same text overwrite each
					// other and the last one read wins.
					string conv = Convert.ToString(k);
					ht[conv] = ClientType.FromObject( dic[k] ) ;
				}
				return;
			}
			CheckSerializable(t);
			
			// TypeDescriptor properties are read first. Reflected public, readable, non-indexed
			// properties then overwrite entries with the same name, and public fields are added
			// only when their value is not null.
			foreach(PropertyDescriptor i in TypeDescriptor.GetProperties(t))
			{
				ht[i.Name] = ClientType.FromObject( i.GetValue(o) );
			}

			foreach(PropertyInfo i in t.GetProperties(BindingFlags.Instance | BindingFlags.Public))
			{
				if (i.GetIndexParameters().Length >0) continue;
				if (!i.CanRead) continue;
				ht[i.Name] = ClientType.FromObject( i.GetValue(o, null) );
			}


			foreach(FieldInfo i in t.GetFields(BindingFlags.Instance | BindingFlags.Public))
			{
				object iov = i.GetValue(o);
				if (iov == null) continue;
				ht[i.Name] = ClientType.FromObject(iov);
			}


		}


		private void CheckSerializable(Type t)
		{
			// Value types always pass. A reference type needs the Serializable flag or
			// XmlTypeAttribute, and any type that implements ISerializable is rejected.
			if (t.IsValueType) return;
			if (!t.IsSerializable)
			{
				if (t.GetCustomAttributes(typeof(XmlTypeAttribute), true).Length == 0)
					throw new Exception("cant convert ClientComplex to:" + t.FullName + "\nthe type is not Serializable or System.Xml.Serialization.XmlTypeAttribute");
			}
			if (ClientType.IsInterface(t, typeof(ISerializable)))
				throw new Exception("cant convert ClientComplex to:" + t.FullName + "\nunable to map a object that implemented ISerializable");
		}

		protected internal override object ChangeToType(Type t)
		{
			if (t == null) throw new ArgumentNullException("t");
			if (t == typeof(ClientType)) return this;
			
			// Hashtable is an IDictionary, so an untyped target gets every key with its converted
			// value in a Hashtable.
			if (t == typeof(object)) return this.ChangeToType(typeof(Hashtable));



			object o;
			if (t.IsValueType)
			{
				o = Activator.CreateInstance(t);
			}
			else
			{
				// GetConstructor with an empty type list finds only a public parameterless
				// constructor.
				ConstructorInfo ci = t.GetConstructor(new Type[0]);
				if (ci == null) throw new Exception("cant convert ClientComplex to:" + t.FullName + "\nthe type have no default Constructor");
				o = ci.Invoke(null);
			}

			if (o is ICustomClientType)
			{
				ICustomClientType ca = (ICustomClientType)o;
				foreach(string k in ht.Keys)
				{
					Type caType = ca.GetCustomType(k);
					if (caType == null) caType = typeof(object);
					ca.SetCustomValue(k, ((ClientType)ht[k]).ChangeToType(caType) );
				}
				return o;
			}

			if (ClientType.IsInterface(t, typeof(IDictionary)))
			{
				// When the type has a default property, that property's type is the target type
				// for every entry; otherwise it is object.
				PropertyDescriptor pd = TypeDescriptor.GetDefaultProperty(t);
				Type ipType = typeof(object);
				if (pd != null) ipType = pd.PropertyType  ;
				
				IDictionary dic = (IDictionary)o;
				foreach(string k in ht.Keys)
				{
					dic[k] = ((ClientType)ht[k]).ChangeToType(ipType);
				}
				return o;
			}

			// The remaining keys map to members by exact name. Keys without a matching member are
			// ignored, and members that are read-only or marked Hidden are skipped.
			CheckSerializable(t);
			
			foreach(PropertyDescriptor i in TypeDescriptor.GetProperties(t))
			{
				if (!ht.Contains(i.Name)) continue;
				if (i.IsReadOnly) continue;
				if (i.DesignTimeOnly)  continue;
				if (i.SerializationVisibility == DesignerSerializationVisibility.Hidden) continue;
				
				i.SetValue(o, ((ClientType)ht[i.Name]).ChangeToType(i.PropertyType) );
			}

			foreach(PropertyInfo i in t.GetProperties(BindingFlags.Instance | BindingFlags.Public))
			{
				if (!ht.Contains(i.Name)) continue;
				if (i.GetIndexParameters().Length >0) continue;
				if (!i.CanWrite) continue;
				DesignerSerializationVisibilityAttribute[] ca 
					= (DesignerSerializationVisibilityAttribute[])
					i.GetCustomAttributes(typeof(DesignerSerializationVisibilityAttribute), true);

				if (ca.Length > 0 && ca[0].Visibility == DesignerSerializationVisibility.Hidden) continue;
				
				i.SetValue(o, ((ClientType)ht[i.Name]).ChangeToType(i.PropertyType),null );
			}


			foreach(FieldInfo i in t.GetFields(BindingFlags.Instance | BindingFlags.Public))
			{
				if (!ht.Contains(i.Name)) continue;
				i.SetValue(o, ((ClientType)ht[i.Name]).ChangeToType(i.FieldType) );
			}

			return o;
		}

		protected internal override void FormatElement(XmlElement e)
		{
			if (e == null) throw new ArgumentNullException("e");
			
			if (serverobj != null)
			{
				Type sot = serverobj.GetType();
				// An enum is sent as a string element holding its name, not as a complex element.
				if (sot.IsEnum)
				{
					new ClientString(serverobj.ToString()).FormatElement(e);
					return;
				}
			}

			e.SetAttribute("t", "complex");
			if (serverobj != null)
			{
				string tos = serverobj.ToString();
				// tostring is written only when ToString returns something other than the full
				// type name.
				if (tos != serverobj.GetType().FullName) e.SetAttribute("tostring", tos);
			}
			foreach(string key in ht.Keys)
			{
				XmlElement ci = e.OwnerDocument.CreateElement("i");
				ci.SetAttribute("p", key);
				e.AppendChild(ci);
				((ClientType)ht[key]).FormatElement(ci);
			}
		}



	}
}
