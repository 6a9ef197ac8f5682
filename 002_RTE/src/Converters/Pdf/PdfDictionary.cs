/*
 * Stores PDF dictionary entries in a Hashtable keyed by name. The indexer returns null for a
 * missing key, and assigning null removes the key. Output writes compact "<<...>>" text, or calls
 * the indented layout when PdfWriter.ListDictionary is set.
 */
using System;
using System.Collections;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// PDF dictionary object. Based on System.Collections.Hashtable.
	/// </summary>
	public class PdfDictionary:PdfObject
	{
		public Hashtable Entries;
		
		public PdfDictionary()
		{
			Entries=new Hashtable();
			needStartSeparator=false;
		}

		public PdfDictionary(string type):this()
		{
			Entries["Type"]=new PdfName(type);
		}

		public PdfDictionary(string type,string subtype):this(type)
		{
			Entries["Subtype"]=new PdfName(subtype);
		}

		public int Count
		{
			get
			{
				return Entries.Count;
			}
		}

		public PdfObject this[string key]
		{
			get
			{
				if(Entries.ContainsKey(key))
					return (PdfObject)Entries[key];
				return null;
			}
			set
			{
				if(value==null)
					Entries.Remove(key);
				else
					Entries[key]=value;
			}
		}

		/// <summary>
		/// This static depth is shared by every dictionary. Nested indented output raises it and
		/// lowers it again around each dictionary.
		/// </summary>
		static int indent=0;
		public override void Output(PdfWriter  writer)
		{
			if (PdfWriter.ListDictionary)
			{
				OutputWithIndent(writer);
			}
			else
			{
				writer.Write("<<");
				
				// Entries are written in Hashtable enumeration order, not insertion order.
				foreach(DictionaryEntry entry in Entries)
				{
					PdfObject obj=(PdfObject)entry.Value;
					writer.Write("/"+entry.Key.ToString());
					// Names need no space after the key, giving "/Type/Action". Indirect values
					// get one, giving "/P 5 0 R".
					if(obj.NeedSeparator)
						writer.Write(" ");
					obj.OutputToObjectStream(writer);
				}

				writer.Write(">>");
			}
		}

		public void OutputWithIndent(PdfWriter  writer)
		{
			writer.WriteLine();
			writer.Write("".PadLeft(indent,'\t'));
			writer.Write("<<");
			writer.WriteLine();
			indent++;
			
			foreach(DictionaryEntry entry in Entries)
			{
				PdfObject obj=(PdfObject)entry.Value;
				writer.Write("".PadLeft(indent,'\t'));
				// The indented layout always puts a space after the key, then a line break after
				// each value.
				writer.Write("/"+entry.Key.ToString()+" ");
				obj.OutputToObjectStream(writer);
				writer.WriteLine();
			}
			indent--;
			writer.Write("".PadLeft(indent,'\t'));
			writer.Write(">>");
			// A final newline is written only once the outermost dictionary closes.
			if (indent==0)writer.WriteLine();
		}

	}
}
