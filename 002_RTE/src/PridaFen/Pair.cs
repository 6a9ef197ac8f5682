using System;
using System.IO.Compression;
using RTE.Converters;

namespace PridaFen {
    public class Pair
    {
        private object _key = null;
        private Object _value = null;

        public Pair()
        { }
        public Pair(object k, object v)
        {
            this.Key = k;
            this.Value = v;
        }

        public object Key
        {
            get
            {
                return _key;
            }
            set
            {
                _key = value;
            }
        }

        public Object Value
        {
            get
            {
                return this._value;
            }
            set
            {
                this._value = value;
            }
        }

        /// <summary>
        /// Key and Value are typed object, so == compares references: two separately boxed 5s
        /// differ. A null pair throws NullReferenceException.
        /// </summary>
        public bool Equals(Pair pair)
        {
            if (this._key == pair.Key && this._value == pair.Value)
                return true;
            else
                return false;
        }
    }
}
