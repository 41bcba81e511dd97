using System;
using System.Collections;
using System.ComponentModel;
using System.Globalization;
using System.Linq;

namespace ValdeTo.Model
{
    /// <summary>
    /// Shows a property's value as the label that _hash holds for it, picked from a drop-down list.
    /// A derived class fills _hash in GetConvertHash.
    /// </summary>
    public abstract class ComboBoxItemTypeConverter : TypeConverter
    {
        protected Hashtable _hash;

        public abstract void GetConvertHash();

        public override bool GetStandardValuesSupported(ITypeDescriptorContext context) => true;

        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context) => true;

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new StandardValuesCollection(_hash.Keys.Cast<object>().OrderBy(k => k).ToArray());
        }

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (!(value is string)) return base.ConvertFrom(context, culture, value);
            return _hash.Keys.Cast<object>().FirstOrDefault(k => Equals(_hash[k], value));
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value != null && _hash.ContainsKey(value)) return _hash[value];
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
