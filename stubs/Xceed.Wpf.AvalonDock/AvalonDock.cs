// Stand-in for Xceed AvalonDock (not served): the docking manager holds a layout tree (root, panels, panes,
// anchorables) written in XAML; the serializer saves and restores which anchorables are shown, by title.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Xml.Linq;
using Xceed.Wpf.AvalonDock.Layout;

namespace Xceed.Wpf.AvalonDock
{
    [ContentProperty("Layout")]
    public class DockingManager : Control
    {
        public DockingManager() { Layout = new LayoutRoot(); }
        public LayoutRoot Layout { get; set; }
    }
}

namespace Xceed.Wpf.AvalonDock.Layout
{
    public abstract class LayoutElement : DependencyObject
    {
        internal virtual IEnumerable<LayoutElement> Items { get { return Enumerable.Empty<LayoutElement>(); } }
    }

    [ContentProperty("RootPanel")]
    public class LayoutRoot : LayoutElement
    {
        public LayoutPanel RootPanel { get; set; }
        internal override IEnumerable<LayoutElement> Items { get { return RootPanel == null ? Enumerable.Empty<LayoutElement>() : new LayoutElement[] { RootPanel }; } }
    }

    [ContentProperty("Children")]
    public class LayoutPanel : LayoutElement
    {
        public LayoutPanel() { Children = new ObservableCollection<LayoutElement>(); }
        public Orientation Orientation { get; set; }
        public ObservableCollection<LayoutElement> Children { get; private set; }
        internal override IEnumerable<LayoutElement> Items { get { return Children; } }
    }

    [ContentProperty("Children")]
    public class LayoutAnchorablePane : LayoutElement
    {
        public LayoutAnchorablePane() { Children = new ObservableCollection<LayoutAnchorable>(); }
        public ObservableCollection<LayoutAnchorable> Children { get; private set; }
        internal override IEnumerable<LayoutElement> Items { get { return Children; } }
    }

    [ContentProperty("Content")]
    public class LayoutAnchorable : LayoutElement
    {
        public LayoutAnchorable() { IsVisible = true; }
        public string Title { get; set; }
        public object Content { get; set; }
        public bool IsVisible { get; private set; }
        public void Show() { IsVisible = true; }
        public void Hide() { IsVisible = false; }
    }

    public static class Extensions
    {
        /// <summary>Every element below this one, depth first.</summary>
        public static IEnumerable<LayoutElement> Descendents(this LayoutElement element)
        {
            foreach (LayoutElement child in element.Items)
            {
                yield return child;
                foreach (LayoutElement below in child.Descendents()) yield return below;
            }
        }
    }
}

namespace Xceed.Wpf.AvalonDock.Layout.Serialization
{
    /// <summary>Writes each anchorable's title and whether it is shown; reading it back shows or hides the anchorables of those titles.</summary>
    public class XmlLayoutSerializer
    {
        private readonly DockingManager _manager;

        public XmlLayoutSerializer(DockingManager manager) { _manager = manager; }

        private IEnumerable<LayoutAnchorable> Anchorables { get { return _manager.Layout.Descendents().OfType<LayoutAnchorable>(); } }

        public void Serialize(TextWriter writer)
        {
            new XElement("LayoutRoot", Anchorables.Select(a => new XElement("LayoutAnchorable", new XAttribute("Title", a.Title ?? ""), new XAttribute("IsVisible", a.IsVisible)))).Save(writer);
        }

        public void Deserialize(TextReader reader)
        {
            foreach (XElement saved in XElement.Load(reader).Elements("LayoutAnchorable"))
            {
                foreach (LayoutAnchorable a in Anchorables.Where(x => x.Title == (string)saved.Attribute("Title")))
                {
                    if ((bool)saved.Attribute("IsVisible")) a.Show(); else a.Hide();
                }
            }
        }
    }
}
