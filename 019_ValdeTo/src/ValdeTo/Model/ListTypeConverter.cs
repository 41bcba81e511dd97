using System.Collections.Generic;
using System.ComponentModel;

namespace ValdeTo.Model
{
    /// <summary>Offers the given values, and only those, in a property grid's drop-down list.</summary>
    public class ListTypeConverter : StringConverter
    {
        private readonly List<string> _values;

        public ListTypeConverter(List<string> values)
        {
            _values = values;
        }

        public override bool GetStandardValuesSupported(ITypeDescriptorContext context) => true;

        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context) => true;

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new StandardValuesCollection(_values);
        }
    }
}
