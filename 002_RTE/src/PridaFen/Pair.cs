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
        /// Key and Value are typed object, so they are compared with object.Equals: two separately
        /// boxed 5s are equal. A null pair is not equal.
        /// </summary>
        public bool Equals(Pair pair)
        {
            if (pair == null)
                return false;
            if (object.Equals(this._key, pair.Key) && object.Equals(this._value, pair.Value))
                return true;
            else
                return false;
        }
    }
}
