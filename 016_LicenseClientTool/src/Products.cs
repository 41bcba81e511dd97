using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace LicenseClientTool
{
    /// <summary>A borrowed licence as LoadData would list it; the borrow screen lists none yet.</summary>
    public class LicenseInfo
    {
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class LicensedItem
    {
        public string Name { get; set; }
        public string ExpirationDate { get; set; }
        public override string ToString() => ExpirationDate;
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class Product
    {
        internal string name;
        internal string expirationDate;
        internal string comment;

        public string Name { get => name; set => name = value; }
        public string ExpirationDate { get => expirationDate; set => expirationDate = value; }
        public string Comment { get => comment; set => comment = value; }
        public NamedList<LicensedItem> Features { get; } = new NamedList<LicensedItem>(item => item.Name);
        public override string ToString() => ExpirationDate;
    }

    /// <summary>The products of a licence, one property grid row each, named after the product.</summary>
    public class Products : NamedList<Product>
    {
        public Products() : base(product => product.Name)
        {
        }
    }

    /// <summary>A list that a PropertyGrid shows as one row per item, named after the item.</summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class NamedList<T> : List<T>, ICustomTypeDescriptor
    {
        private readonly Func<T, string> m_nameOf;

        public NamedList(Func<T, string> nameOf)
        {
            m_nameOf = nameOf;
        }

        public override string ToString() => string.Empty;

        public PropertyDescriptorCollection GetProperties(Attribute[] attributes)
        {
            PropertyDescriptorCollection rows = new PropertyDescriptorCollection(null);
            for (int i = 0; i < Count; i++)
                rows.Add(new ItemDescriptor(m_nameOf(this[i]), i));
            return rows;
        }

        public PropertyDescriptorCollection GetProperties() => GetProperties(null);
        public AttributeCollection GetAttributes() => TypeDescriptor.GetAttributes(this, true);
        public string GetClassName() => TypeDescriptor.GetClassName(this, true);
        public string GetComponentName() => TypeDescriptor.GetComponentName(this, true);
        public TypeConverter GetConverter() => TypeDescriptor.GetConverter(this, true);
        public EventDescriptor GetDefaultEvent() => TypeDescriptor.GetDefaultEvent(this, true);
        public PropertyDescriptor GetDefaultProperty() => null;
        public object GetEditor(Type editorBaseType) => TypeDescriptor.GetEditor(this, editorBaseType, true);
        public EventDescriptorCollection GetEvents() => TypeDescriptor.GetEvents(this, true);
        public EventDescriptorCollection GetEvents(Attribute[] attributes) => TypeDescriptor.GetEvents(this, attributes, true);
        public object GetPropertyOwner(PropertyDescriptor pd) => this;

        private class ItemDescriptor : PropertyDescriptor
        {
            private readonly int m_index;

            public ItemDescriptor(string name, int index) : base(name + "#" + index, null)
            {
                m_index = index;
            }

            public override string DisplayName => Name.Substring(0, Name.LastIndexOf('#'));
            public override Type ComponentType => typeof(NamedList<T>);
            public override bool IsReadOnly => true;
            public override Type PropertyType => typeof(T);
            public override object GetValue(object component) => ((NamedList<T>)component)[m_index];
            public override bool CanResetValue(object component) => false;
            public override void ResetValue(object component) { }
            public override void SetValue(object component, object value) { }
            public override bool ShouldSerializeValue(object component) => false;
        }
    }
}
