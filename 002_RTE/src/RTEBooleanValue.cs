/*
 * Models a three-state boolean (true, false or default) for designer properties, stored as 1, -1
 * or 0. Its converter offers the three values as a dropdown and parses strings through the
 * struct's ConvertFrom. For generated code it emits an InstanceDescriptor that calls ConvertFrom
 * with the ToString text, so "True", "False" and "Default" round-trip through the same parser.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Globalization;
using System.Reflection;

namespace RTE
{
    [TypeConverter(typeof(RTEBooleanValueConverter))]
    public struct RTEBooleanValue
    {
        /// <summary>
        /// 1 means true, -1 means false and 0 means default. A zeroed struct, such as
        /// default(RTEBooleanValue), therefore equals Default.
        /// </summary>
        private int _val;

        /// <summary>
        /// The argument is ignored. This overload exists only so Default can be built with a zero
        /// value.
        /// </summary>
        private RTEBooleanValue(string val)
        {
            _val = 0;
        }

        public RTEBooleanValue(bool val)
        {
            _val = val ? 1 : -1;
        }

        /// <summary>
        /// Matching ignores case. Null or any other text, such as "yes", yields Default rather than
        /// an error.
        /// </summary>
        public static RTEBooleanValue ConvertFrom(string str)
        {
            if (str == null) return Default;
            switch (str.ToLower())
            {
                case "true":
                    return True;
                case "false":
                    return False;
                default:
                    return Default;
            }
        }

        public bool IsDefault
        {
            get { return _val == 0; }
        }

        public bool IsTrue
        {
            get { return _val == 1; }
        }

        public bool IsFalse
        {
            get { return _val == -1; }
        }

        public override string ToString()
        {
            if (IsTrue) return "True";
            if (IsFalse) return "False";
            return "Default";
        }

        /// <summary>
        /// The three states hash to 1, -1 and 0, consistent with Equals.
        /// </summary>
        public override int GetHashCode()
        {
            return _val;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is RTEBooleanValue)) return false;
            return _val == ((RTEBooleanValue)obj)._val;
        }

        public static implicit operator RTEBooleanValue(bool val)
        {
            return val ? True : False;
        }

        /// <summary>
        /// The cast to string selects the private constructor over the bool one.
        /// </summary>
        public static readonly RTEBooleanValue Default = new RTEBooleanValue((string)null);
        public static readonly RTEBooleanValue True = new RTEBooleanValue(true);
        public static readonly RTEBooleanValue False = new RTEBooleanValue(false);
    }

    public class RTEBooleanValueConverter : TypeConverter
    {
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // These three values are what a property grid lists for the user to pick from.
            RTEBooleanValue[] values = new RTEBooleanValue[] { RTEBooleanValue.True, RTEBooleanValue.False, RTEBooleanValue.Default };
            return new StandardValuesCollection(values);
        }

        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            if (destinationType == typeof(InstanceDescriptor)) return true;
            return base.CanConvertTo(context, destinationType);
        }

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            if (sourceType == typeof(string)) return true;
            return base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value is string)
                return RTEBooleanValue.ConvertFrom((string)value);
            return base.ConvertFrom(context, culture, value);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            // The value must be a boxed RTEBooleanValue, or this cast throws.
            RTEBooleanValue bv = (RTEBooleanValue)value;
            if (destinationType == typeof(string))
            {
                if (bv.IsTrue) return "True";
                if (bv.IsFalse) return "False";
                return "Default";
            }
            if (destinationType == typeof(InstanceDescriptor))
            {
                // The struct's only public static member with this name is ConvertFrom(string), so
                // the first match is taken.
                MemberInfo method = typeof(RTEBooleanValue).GetMember("ConvertFrom", MemberTypes.Method, BindingFlags.Static | BindingFlags.Public)[0];
                // The argument is ToString's text, which ConvertFrom parses back to the same
                // state.
                return new InstanceDescriptor(method, new object[] { bv.ToString() });
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override bool GetCreateInstanceSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        public override object CreateInstance(ITypeDescriptorContext context, IDictionary propertyValues)
        {
            throw new Exception("??");
        }
    }
}
