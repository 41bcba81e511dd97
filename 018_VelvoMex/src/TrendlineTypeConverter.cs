/*
 * Lets a property grid show and parse trendline enum values as text, delegating both directions to
 * Globals.TrendlineTypeConvertTo and Globals.TrendlineTypeConvertFrom.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace VelvoMex
{
    /// <summary>
    ///  converter so that we can display descriptive MedianFit, etc.
    /// </summary>
    internal class TrendlineTypeConverter : EnumConverter
    {
        private Type enumType;

        public TrendlineTypeConverter(Type type) : base(type)
        {
            enumType = type;
        }

        /// <summary>
        /// Only conversions to and from string are accepted; any other type reports false.
        /// </summary>
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destType)
        {
            return destType == typeof(string);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType)
        {
            // Culture and destType are not used; the value is handed to Globals as is.
            return Globals.TrendlineTypeConvertTo(value);
        }

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type srcType)
        {
            return srcType == typeof(string);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            return Globals.TrendlineTypeConvertFrom(value);
        }
    }
}
