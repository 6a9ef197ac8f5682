/*
 * Reads an XML config file into a flat list of ConfigSecurity items, each identified by a category
 * and a storage id, and caches the parsed result per path. LoadConfigFile reuses a cached copy
 * while the file's last-write time is unchanged, and hands out clones so callers never share the
 * cached object. Parsing starts from one default item at index 0. Each category in a <category>
 * element gets a clone of that default item, and each storage id gets a clone of its category's
 * item. <security> and <watermark> elements change whichever items are in scope when they are
 * read, so element order matters.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml;
using System.Drawing;

namespace RTE
{
	/// <summary>
	/// Simple class for loading config file. Each call it will create a new object.
	/// </summary>
	public class ConfigFile
	{
		internal  string _filepath;
		internal DateTime _filetime;
		
		
		/// <summary>
		/// Static and shared by all requests, so every read and write of it happens inside the
		/// lock.
		/// </summary>
		private static Hashtable filemap = new Hashtable();
		public static ConfigFile LoadConfigFile(string path)
		{
			if (path == null) throw new ArgumentNullException("path");
			// GetLastWriteTime does not throw for a missing file. The missing file is reported by
			// LoadConfigFileWithoutCache instead.
			DateTime filetime = File.GetLastWriteTime(path);
			lock (filemap)
			{
				ConfigFile rtn = (ConfigFile)filemap[path];
				// The cache is reused only on an exact timestamp match. Any change to the file
				// forces a full reparse.
				if (rtn != null && rtn._filetime == filetime)
					return rtn.Clone();

				rtn = LoadConfigFileWithoutCache(path);
				rtn._filetime = filetime;
				filemap[path] = rtn;
				return rtn.Clone();
			}
		}
		public static ConfigFile LoadConfigFileWithoutCache(string path)
		{
			if (path == null) throw new ArgumentNullException("path");
			if (!File.Exists(path)) throw new Exception("File not exists : " + path);
			XmlDocument xd = new XmlDocument();
			xd.Load(path);
			ConfigFile rtn = new ConfigFile();
			rtn.Load(xd.DocumentElement);
			rtn._filepath = path;
			return rtn;
		}
		
		public ConfigFile Clone()
		{
			ConfigFile rtn = new ConfigFile();
			rtn._filepath = _filepath;
			rtn._filetime = _filetime;
			// The new object's field initializer already added a fresh default item. Clearing it
			// keeps index 0 as the clone of this object's template instead of an extra blank item.
			rtn._items.Clear();
			foreach (ConfigSecurity config in _items)
			{
				rtn._items.Add(config.Clone());
			}
			return rtn;
		}
		
		/// <summary>
		/// The default item is the one added by the field initializer. Load only appends, so it
		/// stays at index 0.
		/// </summary>
		internal ConfigSecurity _template
		{
			get {return (ConfigSecurity)_items[0];}
		}
		public void Load(XmlElement element)
		{
			foreach (XmlNode node in element.ChildNodes)
			{
				XmlElement xe = node as XmlElement;
				if (xe == null) continue;
				// Top-level elements act on every item that exists at that moment, including
				// category items created by earlier <category> elements.
				if (xe.Name == "watermarks") {ParseWatermarks(xe, _items);}
				else if (xe.Name == "security") {ParseSecurity(xe, _items);}
				else if (xe.Name == "category") {ParseCategory(xe);}
				else
				{
					//throw exception
					throw new Exception("Invalid element '" + xe.Name + "' under '" + element.Name + "'");
				}
			}
		}
		
		/// <summary>
		/// For example, for="a,b|c" yields categories a, b and c. Empty pieces, as in "a,,b", are
		/// skipped.
		/// </summary>
		private static char[] spliterchars = ",|/".ToCharArray();
		private void ParseCategory(XmlElement element)
		{
			string cs = element.GetAttribute("for");
			if (cs == null || cs.Length == 0 || cs == "*") 
				throw new Exception("<category> node must specify attribute 'for'");

			//parse categories
			ArrayList items = new ArrayList();
			foreach (string c in cs.Split(spliterchars))
			{
				if (Util.IsNullOrEmpty(c)) continue;
				
				// A null storage id matches only category-level items, so a category named again
				// in a later element reuses its existing item.
				ConfigSecurity cfg = FindItem(c, null);
				if (cfg == null)
				{
					cfg = _template.Clone();
					cfg.Category = c;
					_items.Add(cfg);
				}
				items.Add(cfg);
			}
			ConfigSecurity[] cfgs = (ConfigSecurity[])items.ToArray(typeof(ConfigSecurity));
			
			
			//parse children
			foreach (XmlNode node in element.ChildNodes)
			{
				XmlElement xe = node as XmlElement;
				if (xe == null) continue;
				if (xe.Name == "security") {ParseSecurity(xe, cfgs);}
				else if (xe.Name == "storage") {ParseStorage(xe, cfgs);}
				else
				{
					//throw exception
					throw new Exception("Invalid element '" + xe.Name + "' under '" + element.Name + "'");
				}
			}
		}
		
		private void ParseSecurity(XmlElement element, ICollection secarr)
		{
			string name = element.GetAttribute("name");
			object val;
			// The value is parsed once, and the same setter is applied to each item in scope.
			ConfigSecuritySetter setter = ConfigSecurity.GetSetter(name, element.InnerText, out val);
			foreach (ConfigSecurity item in secarr) setter(item, val);

		}

		private void ParseStorage(XmlElement element, ConfigSecurity[] argsecarr)
		{
			string id = element.GetAttribute("id");
			if (Util.IsNullOrEmpty(id)) 
				throw new Exception("<storage> node missing attribute 'id'");
			
			
			//create a ConfigSecurity[] for security nodes to set value
			ConfigSecurity[] secs = new ConfigSecurity[argsecarr.Length];
			for (int i = 0; i < argsecarr.Length; i++)
			{
				// Reusing an existing (category, id) pair merges repeated <storage> elements. A
				// new storage item clones the category item as it is now. Category-level
				// <security> elements that come after this <storage> element do not reach it.
				ConfigSecurity theitem = FindItem(argsecarr[i].Category, id);
				if (theitem == null)
				{
					theitem = argsecarr[i].Clone();
					theitem.StorageId = id;
					theitem.StorageName = id;
					_items.Add(theitem);
				}
				secs[i] = theitem;
			}
			
			//parse children
			foreach (XmlNode node in element.ChildNodes)
			{
				XmlElement xe = node as XmlElement;
				if (xe == null) continue;
				if (xe.Name == "security") {ParseSecurity(xe, secs);}
				else
				{
					//throw exception
					throw new Exception("Invalid element '" + xe.Name + "' under '" + element.Name + "'");
				}
			}
		}
		/// <summary>
		/// This is a linear search. String equality compares by value, and null matches null.
		/// </summary>
		private ConfigSecurity FindItem(string category, string storageid)
		{
			foreach (ConfigSecurity item in _items)
			{
				if (item.Category == category
					&& item.StorageId == storageid) return item;
			}
			return null;
		}


		
		public ConfigSecurity GetDefaultItem()
		{
			return _template;
		}
		
		public ConfigSecurity[] GetAvailableItems(string category)
		{
			return GetItems(category, false, false);
		}
		
		/// <summary>
		/// Category-level items have a null StorageId, so GetAvailableItems returns only storage
		/// items of that category whose AllowAccess is true.
		/// </summary>
		public ConfigSecurity[] GetItems(string category, bool includeDisabled, bool includeDefault)
		{
			ArrayList rtn = new ArrayList();
			foreach (ConfigSecurity item in _items)
			{
				if (item.Category != category) continue;
				if (!item.AllowAccess && !includeDisabled) continue;
				if (!includeDefault && item.StorageId == null) continue;
				rtn.Add(item);
			}
			return (ConfigSecurity[])rtn.ToArray(typeof(ConfigSecurity));
		}

		private void ParseWatermarks(XmlElement element, ICollection secarr)
		{
			foreach (XmlNode node in element.ChildNodes)
			{
				XmlElement xe = node as XmlElement;
				if (xe == null) continue;
				if (xe.Name == "watermark") {ParseWatermark(xe, secarr);}
				else
				{
					//throw exception
					throw new Exception("Invalid element '" + xe.Name + "' under '" + element.Name + "'");
				}
			}
		}
		
		private void ParseWatermark(XmlElement element, ICollection secarr)
		{
			ConfigWatermark watermark = new ConfigWatermark();
			watermark.FilePath = element.GetAttribute("filepath");
			watermark.XAlign = element.GetAttribute("xalign");
			if (watermark.XAlign != null) watermark.XAlign = watermark.XAlign.ToLower();
			watermark.YAlign = element.GetAttribute("yalign");
			if (watermark.YAlign != null) watermark.YAlign = watermark.YAlign.ToLower();
			// If an attribute is missing or not an integer, the current value (0 by default) is
			// kept. For example, xoffset="12" sets 12, while xoffset="abc" leaves 0.
			TryGetInt32(element, "xoffset", ref watermark.XOffset);
			TryGetInt32(element, "yoffset", ref watermark.YOffset);
			TryGetInt32(element, "minwidth", ref watermark.MinWidth);
			TryGetInt32(element, "minheight", ref watermark.MinHeight);

			// The one ConfigWatermark instance is shared by the Watermarks lists of all items in
			// scope.
			foreach (ConfigSecurity item in secarr) item.Watermarks.Add(watermark);
		}

		private static int TryGetInt32(XmlElement element, string name, int defaultValue)
		{
			string szvalue = element.GetAttribute(name);
			if (Util.IsNullOrEmpty(szvalue)) return defaultValue;
			int rvalue;
			if (int.TryParse(szvalue, out rvalue)) return rvalue;
			return defaultValue;
		}
		private static void TryGetInt32(XmlElement element, string name, ref int val)
		{
			val = TryGetInt32(element, name, val);
		}
		
		/// <summary>
		/// Every new ConfigFile starts with exactly one default item. Clone and _template both
		/// depend on this.
		/// </summary>
		internal ArrayList _items = new ArrayList(new ConfigSecurity[]{new ConfigSecurity()});
	}

	
	/// <summary>
	/// Holds one parsed watermark element. Image is never assigned by this parser.
	/// </summary>
	public class ConfigWatermark
	{
		public string FilePath;
		public string XAlign;
		public string YAlign;
		public int XOffset;
		public int YOffset;
		public int MinWidth;
		public int MinHeight;
		
		public Image Image;
		
		/// <summary>
		/// MemberwiseClone is shallow, so the clone shares the same Image reference.
		/// </summary>
		public ConfigWatermark Clone()
		{
			return (ConfigWatermark)MemberwiseClone();
		}
	}
}
