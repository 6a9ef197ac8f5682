using System;
using System.Collections;

namespace RTE
{
    namespace Convertor
    {
        /// <summary>
        /// HTML parameter helper class
        /// </summary>
        public class Param
        {
            // HTML parameter name
            private string sname  = "";
            // HTML parameter value
            private string svalue = "";
            ///<summary>
            ///Blank param constructor
            ///</summary>
            public Param()
            {
                sname  = "";
                svalue = "";
            }
            ///<summary>
            ///Param constructor
            ///</summary>
            ///<param name="name">HTML parameter name</param>
            ///<param name="value">HTML parameter value</param>
            public Param(string name,string value)
            {
                // Values are stored as given, null included, while the blank constructor starts
                // both at "".
                sname  = name;
                svalue = value;
            }
            ///<summary>
            ///HTML parameter name
            ///</summary>
            public string Name 
            {
                get 
                {
                    return sname;
                }
                set
                {
                    sname = value;
                }
            }
            ///<summary>
            ///HTML parameter value
            ///</summary>
            public string Value 
            {
                get 
                {
                    return svalue;
                }
                set
                {
                    svalue = value;
                }
            }
            ///<summary>
            ///Returns the parameter as name=value
            ///</summary>
            public override string ToString()
            {
                // The value is written unquoted and unescaped, so a value holding spaces or '='
                // reads back ambiguously.
                return string.Format("{0}={1}",sname,svalue);
            }
        }
        ///<summary>HTMLNode collection class.</summary>
        ///<seealso cref="RTE.Convertor.HTMLNode"/>
        public class HTMLNodes : System.Collections.CollectionBase
        {
            ///<summary>Add node to collection </summary>
            ///<param name="node">HTMLNode</param>
            ///<returns>index of added HTMLNode</returns>
            public int Add(HTMLNode node)
            {
                // CollectionBase.List appends at the end, so the new item sits at Count - 1. This
                // holds only while nothing else touches the list during the call.
                this.List.Add(node);
                return this.Count - 1;
            }
            ///<summary>HTMLNode index</summary>
            public HTMLNode this[int index]
            {
                get
                {
                    return (HTMLNode)List[index];
                }
                set
                {
                    List[index] = value;
                }
            }
        }
        ///<summary>HTMLParam collection class.</summary>
        ///<seealso cref="RTE.Convertor.Param"/>
        public class Params : System.Collections.CollectionBase
        {
            ///<summary>Returns collection string</summary>
            public override string ToString()
            {
                // Each param is followed by one space, trailing one included. Two params a=1 and
                // b=2 give "a=1 b=2 ", and an empty collection gives "".
                string outStr = "";
                for(int i=0;i<this.Count;i++)
                    outStr += this[i].ToString()+" ";
                return outStr;
            }

            ///<summary>Add param to collection </summary>
            ///<param name="param">Param</param>
            ///<returns>index of added HTMLParam</returns>
            public int Add(Param param)
            {
                // Same as HTMLNodes.Add: the returned index is Count - 1 after the append, with
                // duplicates kept as separate entries.
                this.List.Add(param);
                return this.Count - 1;
            }
            ///<summary>Add param to collection </summary>
            ///<param name="name">Param Name</param>
            ///<param name="value">Param Value</param>
            ///<returns>index of added HTMLParam</returns>
            public int Add(string name,string value)
            {
                Param tparam = new Param(name,value);
                return this.Add(tparam);
            }
            ///<summary>Param index</summary>
            public Param this[int index]
            {
                get
                {
                    // The cast throws InvalidCastException if a non-Param item got in through the
                    // untyped IList.
                    return (Param)List[index];
                }
                set
                {
                    List[index] = value;
                }
            }
            ///<summary>Returns the first param with the given name, ignoring case, or null</summary>
            public Param ByName(string name)
            {
                // Scans in insertion order and returns the first match, so with duplicate names
                // the earlier param wins.
                for(int i=0;i<Count;i++)
                {
                    // Only the stored name is trimmed, so a lookup name with surrounding spaces
                    // never matches. A null stored name or a null argument throws here. ToLower
                    // uses the current culture.
                    if(this[i].Name.Trim().ToLower()==name.ToLower())
                        return this[i];
                }
                // No match, including on an empty collection, gives null rather than an exception.
                return null;
            }
        }
    }
}
