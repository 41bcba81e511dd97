using System;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;

namespace WeldeMex.Aceit.Util.Wpf
{
    /// <summary>
    /// Conversion class for enumerations that have a "Description" decorator for the enum values.
    /// </summary>
    public class EnumDescriptionTypeConverter : EnumConverter
    {
        public EnumDescriptionTypeConverter(Type type)
            : base(type) { }

        /// <summary>
        /// Passes the enum value given to GetDescription() for processing and return.
        /// </summary>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            // Strings use the Description attribute text; any other destination type falls back to
            // EnumConverter.
            if (destinationType == typeof(string))
            {
                return GetDescription(value);
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }

        /// <summary>
        /// Processes a string name of an enum into its corresponding enum value.
        /// </summary>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            try
            {
                object result = null;
                // Description text is tried first, and the base converter parses names or numbers
                // when no field matches.
                if (value is string)
                {
                    result = ParseDescription((string)value, EnumType);
                }

                if (result != null)
                    return result;

                return base.ConvertFrom(context, culture, value);
            }
            catch (Exception)
            {
                // Any parse failure returns null instead of throwing, so callers must check for
                // null rather than catch.
                return null;
            }
        }

        /// <summary>
        /// Checks to see if a given enum decorator contains the "Description" decorator,
        /// and replaces the enumeration's ToString() with this definition instead.
        /// </summary>
        public static string GetDescription(object value)
        {
            if (value != null)
            {
                // A value not matching a single named field, such as a combined flags value, finds
                // no field and yields an empty string.
                FieldInfo info = value.GetType().GetField(value.ToString());
                if (info != null)
                {

                    DescriptionAttribute[] attributes = (DescriptionAttribute[])info.GetCustomAttributes(typeof(DescriptionAttribute), false);
                    // An empty Description counts as absent, so the field name is used.
                    if (attributes.Length > 0 && attributes[0].Description != String.Empty)
                    {
                        return attributes[0].Description;
                    }
                    else
                    {
                        return value.ToString();
                    }
                }
            }
            // A null value also yields an empty string.
            return String.Empty;
        }

        /// <summary>
        /// Parses an enumeration's description text into the corresponding enum value.
        /// </summary>
        public static object ParseDescription(string description, Type enumType)
        {
            // The value__ backing field is an instance field; GetValue(null) on it would throw,
            // and a match on its name reaches that call.
            foreach (FieldInfo f in enumType.GetFields())
            {
                DescriptionAttribute[] attributes = (DescriptionAttribute[])f.GetCustomAttributes(typeof(DescriptionAttribute), false);
                // The first matching field wins; comparison is ordinal and case-sensitive. A field
                // with a non-empty description matches only by that text, never by its name.
                if (attributes.Length > 0 && attributes[0].Description != String.Empty)
                {
                    if (attributes[0].Description == description)
                        return f.GetValue(null);
                }
                else if (f.Name == description)
                    return f.GetValue(null);
            }
            return null;
        }

        /// <summary>
        /// Generics version of ParseDescription which lets the calling function include a default value.
        /// </summary>
        public static T ParseDescription<T>(string description, T @default)
        {
            // A failed parse returns @default; a type that is not an enum makes GetFields return
            // its public fields instead.
            object foundValue = EnumDescriptionTypeConverter.ParseDescription(description, typeof(T));
            if (foundValue != null)
                return (T)foundValue;

            return @default;
        }
    }
}
