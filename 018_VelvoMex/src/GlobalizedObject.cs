using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace VelvoMex
{
    /// <summary>
    /// Base of the objects shown in the configuration grid. Each property's label, description
    /// and category come from the client's resource DLL by the id that Globals lists for the
    /// property's Identifier, with the attribute's own text as the default.
    /// </summary>
    public class GlobalizedObject : ICustomTypeDescriptor
    {
        /// <summary>
        /// Names of the properties PropertyHandler.SetPropertyReadOnly has made read-only.
        /// </summary>
        internal readonly HashSet<string> ReadOnlyProperties = new HashSet<string>();

        public PropertyDescriptorCollection GetProperties(Attribute[] attributes)
        {
            var properties = TypeDescriptor.GetProperties(this, attributes, true).Cast<PropertyDescriptor>()
                .Select(p => (PropertyDescriptor)new GlobalizedPropertyDescriptor(p, this));
            return new PropertyDescriptorCollection(properties.ToArray());
        }

        public PropertyDescriptorCollection GetProperties() { return GetProperties(null); }
        public AttributeCollection GetAttributes() { return TypeDescriptor.GetAttributes(this, true); }
        public string GetClassName() { return TypeDescriptor.GetClassName(this, true); }
        public string GetComponentName() { return TypeDescriptor.GetComponentName(this, true); }
        public TypeConverter GetConverter() { return TypeDescriptor.GetConverter(this, true); }
        public EventDescriptor GetDefaultEvent() { return TypeDescriptor.GetDefaultEvent(this, true); }
        public PropertyDescriptor GetDefaultProperty() { return TypeDescriptor.GetDefaultProperty(this, true); }
        public object GetEditor(Type editorBaseType) { return TypeDescriptor.GetEditor(this, editorBaseType, true); }
        public EventDescriptorCollection GetEvents(Attribute[] attributes) { return TypeDescriptor.GetEvents(this, attributes, true); }
        public EventDescriptorCollection GetEvents() { return TypeDescriptor.GetEvents(this, true); }
        public object GetPropertyOwner(PropertyDescriptor pd) { return this; }
    }

    /// <summary>
    /// A property of a GlobalizedObject with its globalized texts and its read-only state.
    /// </summary>
    internal class GlobalizedPropertyDescriptor : PropertyDescriptor
    {
        private readonly PropertyDescriptor _basePropertyDescriptor;
        private readonly GlobalizedObject _owner;
        private readonly GlobalizedPropertyAttribute _globalizedProperty;

        public GlobalizedPropertyDescriptor(PropertyDescriptor basePropertyDescriptor, GlobalizedObject owner) : base(basePropertyDescriptor)
        {
            _basePropertyDescriptor = basePropertyDescriptor;
            _owner = owner;
            _globalizedProperty = basePropertyDescriptor.Attributes.OfType<GlobalizedPropertyAttribute>().FirstOrDefault();
        }

        public override string DisplayName
        {
            get
            {
                if (_globalizedProperty == null) return _basePropertyDescriptor.DisplayName;
                return Globals.GetDisplayName(Globals.GetPropertyGridItemResourceId(_globalizedProperty.Identifier + Globals.PropertyGridItemDisplayName), _globalizedProperty.Name);
            }
        }

        public override string Description
        {
            get
            {
                if (_globalizedProperty == null) return _basePropertyDescriptor.Description;
                return Globals.GetDisplayName(Globals.GetPropertyGridItemResourceId(_globalizedProperty.Identifier + Globals.PropertyGridItemDescription), _globalizedProperty.Description);
            }
        }

        public override bool IsReadOnly { get { return _basePropertyDescriptor.IsReadOnly || _owner.ReadOnlyProperties.Contains(Name); } }
        public override Type ComponentType { get { return _basePropertyDescriptor.ComponentType; } }
        public override Type PropertyType { get { return _basePropertyDescriptor.PropertyType; } }
        public override bool CanResetValue(object component) { return _basePropertyDescriptor.CanResetValue(component); }
        public override object GetValue(object component) { return _basePropertyDescriptor.GetValue(component); }
        public override void ResetValue(object component) { _basePropertyDescriptor.ResetValue(component); }
        public override void SetValue(object component, object value) { _basePropertyDescriptor.SetValue(component, value); }
        public override bool ShouldSerializeValue(object component) { return _basePropertyDescriptor.ShouldSerializeValue(component); }
    }

    /// <summary>
    /// A grid category whose label is looked up by the category name.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class GlobalizedCategoryAttribute : CategoryAttribute
    {
        public GlobalizedCategoryAttribute(string category) : base(category)
        {
        }

        protected override string GetLocalizedString(string value)
        {
            return Globals.GetDisplayName(Globals.GetPropertyGridItemResourceId(value + Globals.PropertyGridItemDisplayName), value);
        }
    }

    /// <summary>
    /// The default label and description of a grid property, and the Identifier
    /// ("Category.Property") under which Globals lists their resource ids.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class GlobalizedPropertyAttribute : Attribute
    {
        public GlobalizedPropertyAttribute(string name)
        {
            Name = name;
            Description = "";
            Identifier = "";
        }

        public string Name { get; private set; }
        public string Description { get; set; }
        public string Identifier { get; set; }
    }

    public static class PropertyHandler
    {
        /// <summary>
        /// Makes the named grid property of a GlobalizedObject read-only, or editable again.
        /// </summary>
        public static void SetPropertyReadOnly(object selectedObject, string propertyName, bool readOnly)
        {
            var globalizedObject = (GlobalizedObject)selectedObject;
            if (readOnly)
                globalizedObject.ReadOnlyProperties.Add(propertyName);
            else
                globalizedObject.ReadOnlyProperties.Remove(propertyName);
        }
    }

    /// <summary>
    /// Shows a bool as Yes or No in the grid.
    /// </summary>
    public class YesNoConverter : BooleanConverter
    {
        public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
        {
            if (value is bool && destinationType == typeof(string))
                return (bool)value ? "Yes" : "No";
            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            if (value is string)
                return (string)value == "Yes";
            return base.ConvertFrom(context, culture, value);
        }
    }

    /// <summary>
    /// Drop-down editor of a flags enum: one check box a flag, named by the property's converter.
    /// </summary>
    public class FlagEnumUIEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return UITypeEditorEditStyle.DropDown;
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            var editorService = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
            if (editorService == null || value == null)
                return value;

            Type enumType = value.GetType();
            int flags = Convert.ToInt32(value);
            var listBox = new CheckedListBox { CheckOnClick = true, BorderStyle = BorderStyle.None };
            var flagValues = Enum.GetValues(enumType).Cast<object>().Where(v => Convert.ToInt32(v) != 0).ToList();
            foreach (object flag in flagValues)
            {
                int bit = Convert.ToInt32(flag);
                listBox.Items.Add(context.PropertyDescriptor.Converter.ConvertTo(flag, typeof(string)), (flags & bit) == bit);
            }
            listBox.Height = listBox.ItemHeight * (flagValues.Count + 1);
            editorService.DropDownControl(listBox);

            int result = 0;
            foreach (int index in listBox.CheckedIndices)
                result |= Convert.ToInt32(flagValues[index]);
            return Enum.ToObject(enumType, result);
        }
    }
}
