using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace ValdeTo.Model
{
    /// <summary>One filter of the property grid: a category of the selected data set and the value chosen for it.</summary>
    public class CustomProperty
    {
        public string Category { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public object Value { get; set; }
        public Type ProType { get; set; }
        public TypeConverter Converter { get; set; }
    }

    /// <summary>
    /// The filters shown in the property grid: each CustomProperty is a property of this object. Null entries (a
    /// category with no choices) are left out.
    /// </summary>
    public class CustomProperties : List<CustomProperty>, ICustomTypeDescriptor
    {
        public PropertyDescriptorCollection GetProperties(Attribute[] attributes)
        {
            return new PropertyDescriptorCollection(this.Where(p => p != null).Select(p => new CustomPropertyDescriptor(p)).ToArray());
        }

        public PropertyDescriptorCollection GetProperties() => GetProperties(null);
        public AttributeCollection GetAttributes() => TypeDescriptor.GetAttributes(this, true);
        public string GetClassName() => TypeDescriptor.GetClassName(this, true);
        public string GetComponentName() => TypeDescriptor.GetComponentName(this, true);
        public TypeConverter GetConverter() => TypeDescriptor.GetConverter(this, true);
        public EventDescriptor GetDefaultEvent() => TypeDescriptor.GetDefaultEvent(this, true);
        public PropertyDescriptor GetDefaultProperty() => null;
        public object GetEditor(Type editorBaseType) => TypeDescriptor.GetEditor(this, editorBaseType, true);
        public EventDescriptorCollection GetEvents(Attribute[] attributes) => TypeDescriptor.GetEvents(this, attributes, true);
        public EventDescriptorCollection GetEvents() => TypeDescriptor.GetEvents(this, true);
        public object GetPropertyOwner(PropertyDescriptor pd) => this;
    }

    /// <summary>Reads and writes a CustomProperty's Value, and shows it with the property's converter.</summary>
    public class CustomPropertyDescriptor : PropertyDescriptor
    {
        public CustomProperty Property { get; }

        public CustomPropertyDescriptor(CustomProperty property)
            : base(property.Name, new Attribute[] { new CategoryAttribute(property.Category), new DescriptionAttribute(property.Description ?? "") })
        {
            Property = property;
        }

        public override Type ComponentType => typeof(CustomProperties);
        public override bool IsReadOnly => false;
        public override Type PropertyType => Property.Value?.GetType() ?? typeof(string);
        public override TypeConverter Converter => Property.Converter ?? base.Converter;
        public override bool CanResetValue(object component) => false;
        public override object GetValue(object component) => Property.Value;
        public override void ResetValue(object component) { }
        public override void SetValue(object component, object value) { Property.Value = value; OnValueChanged(component, EventArgs.Empty); }
        public override bool ShouldSerializeValue(object component) => false;
    }
}
