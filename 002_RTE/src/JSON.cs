/*
 * Builds a tree of values that writes itself out as JavaScript literal text: strings are
 * single-quoted and escaped through Utility.JSEncode, and doubles may come out as NaN or Infinity.
 * JSON_RawData and JSON_Code are leaves that hold their finished text, while JSON_List and
 * JSON_Dictionary are containers that stream their children into a TextWriter. Each container
 * records its owner in _parent, so one container cannot be placed in two containers at once.
 * Containers can also flatten themselves into nested object arrays with SaveViewState and rebuild
 * from them with LoadViewState; SetToArray and FromArray encode one node per slot for this.
 */
using System;
using System.IO;
using System.Text;
using System.Web;
using System.Collections;
using System.Globalization;

namespace RTE
{
    #region class JSON_Base

    /// <summary>
    /// Every node exposes CloneIfRequired, ToJSON and WriteJSON. The implicit conversions let
    /// callers pass plain strings, booleans and numbers straight to Add, because each primitive is
    /// wrapped in a JSON_RawData with its literal already formatted.
    /// </summary>
    internal abstract class JSON_Base
    {
        /// <summary>
        /// Containers return a deep copy here, since a container may have only one parent. Leaves
        /// never change after construction, so they return themselves and can be shared between
        /// trees.
        /// </summary>
        public abstract JSON_Base CloneIfRequired();

        public abstract string ToJSON();

        /// <summary>
        /// Leaves use this default and write their cached text. The containers override it so that
        /// nested children write straight into the same writer instead of building intermediate
        /// strings.
        /// </summary>
        public virtual void WriteJSON(TextWriter writer)
        {
            writer.Write(ToJSON());
        }

        /// <summary>
        /// A null string gives a null node, not a quoted literal. Lists write such an entry as
        /// null, and JSON_Dictionary.Add treats a null node as a removal.
        /// </summary>
        public static implicit operator JSON_Base(string val)
        {
            if (val == null) return null;
            // The text is single-quoted. JSEncode turns backslash, double quote, apostrophe, CR,
            // LF, <, > and & into \xHH escapes, so "a'b" becomes 'a\x27b'.
            return new JSON_RawData(val, "'" + Utility.JSEncode(val) + "'");
        }

        public static implicit operator JSON_Base(bool val)
        {
            return new JSON_RawData(val, val ? "true" : "false");
        }

        public static implicit operator JSON_Base(int val)
        {
            return new JSON_RawData(val, val.ToString());
        }

        public static implicit operator JSON_Base(long val)
        {
            return new JSON_RawData(val, val.ToString());
        }

        /// <summary>
        /// The invariant culture keeps the decimal separator as '.' whatever the server culture is,
        /// so 1.5f is always written as 1.5.
        /// </summary>
        public static implicit operator JSON_Base(float val)
        {
            return new JSON_RawData(val, val.ToString(CultureInfo.InvariantCulture));
        }

        public static implicit operator JSON_Base(double val)
        {
            // double.Epsilon goes back through the int conversion and becomes raw text "0" with a
            // boxed int 0 as its value. NaN and the infinities are written as JavaScript
            // identifiers, which a strict JSON parser would reject.
            if (val == double.Epsilon)
                return 0;
            else if (double.IsNaN(val))
                return new JSON_RawData(val, "NaN");
            else if (double.IsPositiveInfinity(val))
                return new JSON_RawData(val, "Infinity");
            else if (double.IsNegativeInfinity(val))
                return new JSON_RawData(val, "-Infinity");
            else
                return new JSON_RawData(val, val.ToString(CultureInfo.InvariantCulture));
        }

        public static implicit operator JSON_Base(decimal val)
        {
            return new JSON_RawData(val, val.ToString(CultureInfo.InvariantCulture));
        }

    }

    #endregion

    #region class JSON_RawData

    internal class JSON_RawData : JSON_Base
    {
        /// <summary>
        /// _val is what the container indexers hand back and what view state saves. _json is the
        /// exact text that gets written out.
        /// </summary>
        private object _val;
        private string _json;

        public JSON_RawData(object val, string json)
        {
            _val = val;
            _json = json;
        }

        public object Value
        {
            get { return _val; }
        }

        public override string ToJSON()
        {
            return _json;
        }

        public override JSON_Base CloneIfRequired()
        {
            return this;
        }

    }

    #endregion

    #region class JSON_Code

    /// <summary>
    /// The code string is written verbatim with no quoting or escaping, for example a function
    /// expression. A null string is rejected when the node is built.
    /// </summary>
    internal class JSON_Code : JSON_Base
    {
        private string _code;

        public JSON_Code(string code)
        {
            if (code == null) throw new ArgumentNullException("code");
            _code = code;
        }

        public string Code
        {
            get { return _code; }
        }

        public override string ToJSON()
        {
            return _code;
        }

        public override JSON_Base CloneIfRequired()
        {
            return this;
        }

    }

    #endregion

    /// <summary>
    /// Base class for the two containers. _parent is set when a container is added to another
    /// container, and it is cleared when the container is replaced, removed or reloaded.
    /// </summary>
    internal abstract class JSON_Object : JSON_Base
    {
        internal JSON_Object _parent;

        /// <summary>
        /// Callers pass item as JSON_Object, so leaves arrive here as null and are skipped. Because
        /// the check runs before the item is stored, an item that already has a parent throws and
        /// is never added.
        /// </summary>
        protected static void MakeParent(JSON_Object item, JSON_Object newparent)
        {
            if (item == null)
                return;
            if (item._parent != null)
                throw new Exception("object already be included. you can't add it to another list or dictionary again.");
            item._parent = newparent;
        }

        /// <summary>
        /// Writes the type tag at arr[index] and the payload at arr[c + index], where c is the
        /// entry count. For a list of 2 items the array has 4 slots: tags in 0 and 1, payloads in 2
        /// and 3. A null val must be skipped by the caller, because val.GetType() would fail on it.
        /// </summary>
        internal static void SetToArray(int c, object[] arr, int index, JSON_Base val)
        {
            if (val is JSON_Dictionary)
            {
                arr[index] = "d";
                arr[c + index] = ((JSON_Dictionary)val).SaveViewState();
            }
            else if (val is JSON_List)
            {
                arr[index] = "l";
                arr[c + index] = ((JSON_List)val).SaveViewState();
            }
            else if (val is JSON_RawData)
            {
                arr[index] = "r";
                // Both the value and the formatted text are saved, so the rebuilt node writes
                // exactly the same text without formatting the value again.
                arr[c + index] = new object[] { ((JSON_RawData)val).Value, ((JSON_RawData)val).ToJSON() };
            }
            else if (val is JSON_Code)
            {
                arr[index] = "c";
                arr[c + index] = ((JSON_Code)val).Code;
            }
            else
            {
                throw new Exception("Invalid type : " + val.GetType().FullName);
            }
        }

        /// <summary>
        /// A null tag means the saved entry was null, because SetToArray was skipped for it, so
        /// this returns null. Nested containers are rebuilt by recursing through LoadViewState.
        /// </summary>
        internal static JSON_Base FromArray(int c, object[] arr, int index)
        {
            string type = (string)arr[index];
            if (type == null)
                return null;
            switch (type)
            {
                case "d":
                    JSON_Dictionary d = new JSON_Dictionary();
                    d.LoadViewState(arr[c + index]);
                    return d;
                case "l":
                    JSON_List l = new JSON_List();
                    l.LoadViewState(arr[c + index]);
                    return l;
                case "r":
                    object[] o = (object[])arr[c + index];
                    return new JSON_RawData(o[0], (string)o[1]);
                case "c":
                    return new JSON_Code((string)arr[c + index]);
                default:
                    break;
            }
            throw new Exception("Invalid type " + type);
        }
    }

    #region class JSON_List

    internal class JSON_List : JSON_Object
    {
        private ArrayList _list = new ArrayList();

        public JSON_List() { }

        /// <summary>
        /// index is increased before the null check, so a null item leaves both of its slots null
        /// and the later items keep their positions.
        /// </summary>
        public object SaveViewState()
        {
            int c = _list.Count;
            object[] arr = new object[c * 2];

            int index = -1;
            foreach (JSON_Base item in _list)
            {
                index++;
                if (item == null)
                    continue;
                SetToArray(c, arr, index, item);
            }

            return arr;
        }

        /// <summary>
        /// Loading replaces the current contents. Existing children are detached first so they can
        /// be added to another container afterwards. A null state leaves the list unchanged.
        /// </summary>
        public void LoadViewState(object state)
        {
            if (state == null) return;

            if (_list.Count > 0)
            {
                // detach parents.
                foreach (JSON_Base o in _list)
                {
                    JSON_Object obj = o as JSON_Object;
                    if (obj != null)
                        obj._parent = null;
                }
                _list = new ArrayList();
            }

            object[] arr = (object[])state;
            int c = arr.Length / 2;
            for (int i = 0; i < c; i++)
            {
                // Going through Add gives each rebuilt container this list as its parent.
                Add(FromArray(c, arr, i));
            }
        }


        public override JSON_Base CloneIfRequired()
        {
            return Clone();
        }

        /// <summary>
        /// Makes a deep copy: child containers are cloned recursively, leaves are shared, and null
        /// entries stay null in the same positions.
        /// </summary>
        public JSON_List Clone()
        {
            JSON_List newList = new JSON_List();
            if (_list.Count == 0)
                return newList;
            foreach (JSON_Base item in _list)
            {
                if (item == null)
                    newList.Add(null);
                else
                    newList.Add(item.CloneIfRequired());
            }
            return newList;
        }

        #region generic interface

        /// <summary>
        /// Leaves are unwrapped to their original value, for example a boxed int. Containers and
        /// JSON_Code nodes are returned as nodes.
        /// </summary>
        public object this[int index]
        {
            get
            {
                object o = _list[index];
                JSON_RawData ret = o as JSON_RawData;
                if (ret != null)
                    return ret.Value;
                return o;
            }
        }

        public int Count
        {
            get
            {
                return _list.Count;
            }
        }

        /// <summary>
        /// Null items are allowed and are written as null. The method returns this so calls can be
        /// chained.
        /// </summary>
        public JSON_List Add(JSON_Base item)
        {
            MakeParent(item as JSON_Object, this);
            _list.Add(item);
            return this;
        }

        /// <summary>
        /// Each item gets the same ownership check as Add. If a later item already has a parent,
        /// the exception leaves the earlier items added.
        /// </summary>
        public JSON_List AddItems(params JSON_Base[] items)
        {
            foreach (JSON_Base item in items)
            {
                MakeParent(item as JSON_Object, this);
                _list.Add(item);
            }
            return this;
        }

        /// <summary>
        /// Returns the new child rather than this, so the caller can fill the nested list directly.
        /// </summary>
        public JSON_List AddList()
        {
            JSON_List item = new JSON_List();
            Add(item);
            return item;
        }

        public JSON_Dictionary AddDictionary()
        {
            JSON_Dictionary item = new JSON_Dictionary();
            Add(item);
            return item;
        }

        #endregion

        #region output as json

        public override string ToJSON()
        {
            StringBuilder sb = new StringBuilder();
            StringWriter sw = new StringWriter(sb);
            WriteJSON(sw);
            return sb.ToString();
        }

        /// <summary>
        /// A comma is written before every item after the first, so 1, "a" and null produce
        /// [1,'a',null].
        /// </summary>
        public override void WriteJSON(TextWriter writer)
        {
            writer.Write("[");
            for (int i = 0; i < _list.Count; i++)
            {
                if (i > 0)
                    writer.Write(",");
                JSON_Base item = (JSON_Base)_list[i];
                if (item == null)
                    writer.Write("null");
                else
                    item.WriteJSON(writer);
            }
            writer.Write("]");
        }

        #endregion

    }

    #endregion

    #region class JSON_Dictionary

    internal class JSON_Dictionary : JSON_Object
    {
        public JSON_Dictionary() { }

        #region SaveState and LoadState

        /// <summary>
        /// Hashtable enumeration order is not insertion order, so the order of keys in the output
        /// and in saved state is not fixed.
        /// </summary>
        private Hashtable _dict = new Hashtable();

        /// <summary>
        /// The array holds 3c slots: tags in 0..c-1, payloads in c..2c-1 and keys in 2c..3c-1. With
        /// 2 entries the array has 6 slots, and the first key is stored at slot 4.
        /// </summary>
        public object SaveViewState()
        {
            int c = _dict.Count;
            object[] arr = new object[c * 3];

            int index = -1;
            foreach (DictionaryEntry de in _dict)
            {
                index++;
                arr[c * 2 + index] = de.Key;
                JSON_Base item = (JSON_Base)de.Value;
                if (item == null)
                    continue;
                SetToArray(c, arr, index, item);
            }
            return arr;
        }

        public void LoadViewState(object state)
        {
            if (state == null) return;

            if (_dict.Count > 0)
            {
                // detach parents.
                foreach (DictionaryEntry de in _dict)
                {
                    JSON_Object obj = de.Value as JSON_Object;
                    if (obj != null)
                        obj._parent = null;
                }
                _dict = new Hashtable();
            }

            object[] arr = (object[])state;
            // Matches the 3-part layout written by SaveViewState: keys are read from the last
            // third of the array.
            int c = arr.Length / 3;
            for (int i = 0; i < c; i++)
            {
                string key = (string)arr[c * 2 + i];
                Add(key, FromArray(c, arr, i));
            }
        }

        public override JSON_Base CloneIfRequired()
        {
            return Clone();
        }

        public JSON_Dictionary Clone()
        {
            JSON_Dictionary newDict = new JSON_Dictionary();
            if (_dict.Count == 0)
                return newDict;
            foreach (DictionaryEntry de in _dict)
            {
                JSON_Base item = (JSON_Base)de.Value;
                if (item == null)
                {
                    newDict.Add((string)de.Key, null);
                }
                else
                {
                    newDict.Add((string)de.Key, item.CloneIfRequired());
                }
            }
            return newDict;
        }

        #endregion

        #region generic interface

        /// <summary>
        /// A null key throws. A missing key returns null, the same result as a stored null.
        /// </summary>
        public object this[string key]
        {
            get
            {
                if (key == null) throw new ArgumentNullException("key");
                object o = _dict[key];
                JSON_RawData ret = o as JSON_RawData;
                if (ret != null)
                    return ret.Value;
                return o;
            }
        }

        public int Count
        {
            get
            {
                return _dict.Count;
            }
        }

        /// <summary>
        /// val2 is used when val1 is null. If both are null nothing is added, and any entry already
        /// stored under the key is kept.
        /// </summary>
        public JSON_Dictionary Add(string key, string val1, string val2)
        {
            if (val1 == null) val1 = val2;
            if (val1 == null) return this;
            return Add(key, val1);
        }

        /// <summary>
        /// A null item removes the key. A container already stored under the key is detached, so it
        /// can be placed somewhere else.
        /// </summary>
        public JSON_Dictionary Add(string key, JSON_Base item)
        {
            if (key == null) throw new ArgumentNullException("key");
            // This check runs before any change, so adding an owned container throws and leaves
            // the dictionary unchanged. That includes adding the same container again under the
            // same key.
            MakeParent(item as JSON_Object, this);
            JSON_Object obj = _dict[key] as JSON_Object;
            if (obj != null)    // remove existing item.
                obj._parent = null;
            if (item == null)    // remove item.
                _dict.Remove(key);
            else
                _dict[key] = item;
            return this;
        }

        public JSON_List AddList(string key)
        {
            JSON_List item = new JSON_List();
            Add(key, item);
            return item;
        }

        public JSON_Dictionary AddDictionary(string key)
        {
            JSON_Dictionary item = new JSON_Dictionary();
            Add(key, item);
            return item;
        }

        #endregion

        #region output as json

        public override string ToJSON()
        {
            StringBuilder sb = new StringBuilder();
            StringWriter sw = new StringWriter(sb);
            WriteJSON(sw);
            return sb.ToString();
        }

        /// <summary>
        /// Keys are written single-quoted and escaped like strings, so the output looks like
        /// {'a':1,'b':'x'}.
        /// </summary>
        public override void WriteJSON(TextWriter writer)
        {
            writer.Write("{");
            int index = -1;
            foreach (DictionaryEntry de in _dict)
            {
                index++;
                if (index > 0)
                    writer.Write(",");
                writer.Write("'");
                writer.Write(Utility.JSEncode((string)de.Key));
                writer.Write("':");
                JSON_Base item = (JSON_Base)de.Value;
                if (item == null)
                    writer.Write("null");
                else
                    item.WriteJSON(writer);
            }
            writer.Write("}");
        }

        #endregion
    }

    #endregion

}
