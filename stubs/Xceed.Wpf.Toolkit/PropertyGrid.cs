// Stand-in for the Xceed WPF toolkit's PropertyGrid (not served): lists the browsable properties of SelectedObject
// as PropertyItems and raises PropertyValueChanged when one of them is set.
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")]
[assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit.PropertyGrid")]

namespace Xceed.Wpf.Toolkit.PropertyGrid
{
    public delegate void PropertyValueChangedEventHandler(object sender, PropertyValueChangedEventArgs e);

    public class PropertyValueChangedEventArgs : RoutedEventArgs
    {
        public PropertyValueChangedEventArgs(RoutedEvent routedEvent, object source) : base(routedEvent, source) { }
    }

    /// <summary>One property of the selected object; setting Value sets the property and tells the grid.</summary>
    public class PropertyItem : Control
    {
        private readonly PropertyGrid _grid;
        private readonly object _instance;

        public PropertyItem(PropertyGrid grid, object instance, PropertyDescriptor descriptor)
        {
            _grid = grid;
            _instance = instance;
            PropertyDescriptor = descriptor;
        }

        public PropertyDescriptor PropertyDescriptor { get; private set; }
        public string Category { get { return PropertyDescriptor.Category; } }
        public string DisplayName { get { return PropertyDescriptor.DisplayName; } }

        public object Value
        {
            get { return PropertyDescriptor.GetValue(_instance); }
            set
            {
                PropertyDescriptor.SetValue(_instance, value);
                _grid.RaiseEvent(new PropertyValueChangedEventArgs(PropertyGrid.PropertyValueChangedEvent, this));
            }
        }
    }

    public class PropertyGrid : Control
    {
        public static readonly DependencyProperty SelectedObjectProperty = DependencyProperty.Register("SelectedObject", typeof(object), typeof(PropertyGrid),
            new PropertyMetadata(null, (d, e) => ((PropertyGrid)d).Fill()));

        public static readonly RoutedEvent PropertyValueChangedEvent = EventManager.RegisterRoutedEvent("PropertyValueChanged", RoutingStrategy.Bubble,
            typeof(PropertyValueChangedEventHandler), typeof(PropertyGrid));

        public PropertyGrid() { Properties = new ObservableCollection<PropertyItem>(); }

        public object SelectedObject { get { return GetValue(SelectedObjectProperty); } set { SetValue(SelectedObjectProperty, value); } }
        public ObservableCollection<PropertyItem> Properties { get; private set; }

        public event PropertyValueChangedEventHandler PropertyValueChanged
        {
            add { AddHandler(PropertyValueChangedEvent, value); }
            remove { RemoveHandler(PropertyValueChangedEvent, value); }
        }

        private void Fill()
        {
            Properties.Clear();
            if (SelectedObject == null) return;
            foreach (PropertyDescriptor p in TypeDescriptor.GetProperties(SelectedObject).Cast<PropertyDescriptor>().Where(p => p.IsBrowsable))
            {
                Properties.Add(new PropertyItem(this, SelectedObject, p));
            }
        }
    }
}

namespace Xceed.Wpf.Toolkit.PropertyGrid.Attributes
{
    /// <summary>The place of a property in the grid; the namespace 029 imports.</summary>
    [System.AttributeUsage(System.AttributeTargets.Property)]
    public class PropertyOrderAttribute : System.Attribute
    {
        public PropertyOrderAttribute(int order) { Order = order; }
        public int Order { get; private set; }
    }
}
