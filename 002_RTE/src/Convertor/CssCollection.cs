/*
 * Keeps a list of CSS name/value entries, each keyed by name, type and a For string. SetNameValue
 * lowercases the name, looks it up with IndexOf, and then either overwrites the value of the match
 * or appends a new entry. A key therefore appears at most once when entries are added only through
 * SetNameValue.
 */
using System;
using System.Collections;

namespace RTE.Convertor
{
    public class CssColection : System.Collections.CollectionBase
    {
        /// <summary>
        /// Returns the index of the new entry, which is always the last position.
        /// </summary>
        public int Add(Css css)
        {
            List.Add(css);
            return this.Count - 1;
        }

        public Css this[int index]
        {
            set
            {
                List[index] = value;
            }
            get
            {
                return (Css)List[index];
            }
        }

        /// <summary>
        /// Linear search that returns the first entry whose type, name and For all match, or -1.
        /// The name comparison is case-sensitive, so lookups must use the lowercase form that
        /// SetNameValue stores.
        /// </summary>
        public int IndexOf(string name, CssType cssType, string strfor)
        {
            int index = -1;
            for (int i = 0; i < Count; i++)
            {
                if (this[i].Type == cssType &&
                    this[i].Name.Equals(name) &&
                    this[i].For.Equals(strfor))
                {
                    index = i;
                    break;
                }
            }
            return index;
        }

    }

    public class Csss
    {
        CssColection cssColection;

        public Csss()
        {
            cssColection = new CssColection();
        }

        public void SetNameValue(string cssName, string cssValue, CssType cssType, string strFor)
        {
            int index = cssColection.IndexOf(cssName.ToLower(), cssType, strFor);
            Css css;
            if (index != -1)
            {
                css = cssColection[index];
                css.Value = cssValue;
                cssColection[index] = css;
            }
            else
            {
                css = new Css();
                css.Name = cssName.ToLower();
                css.Value = cssValue;
                css.Type = cssType;
                css.For = strFor;
                cssColection.Add(css);
            }
        }

        public CssColection Css
        {
            get
            {
                return cssColection;
            }
        }
        /// <summary>
        /// Builds a new Csss holding the same entries in the same order; later SetNameValue calls
        /// that append to one list do not append to the other.
        /// </summary>
        public Csss Clone()
        {
            Csss target = new Csss();
            for (int i = 0; i < this.Css.Count; i++)
            {
                Css css = cssColection[i];
                target.Css.Add(css);
            }
            return target;
        }
    }
}
