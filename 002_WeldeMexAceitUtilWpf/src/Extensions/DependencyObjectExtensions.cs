using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace WeldeMex.Aceit.Util.Wpf.Extensions
{
    /// <summary>
    /// Walks the element tree, as ScrollViewerCorrector needs it.
    /// </summary>
    public static class DependencyObjectExtensions
    {
        /// <summary>
        /// Every descendant of the given type, depth first, in the visual tree, and in the logical
        /// tree where an element has no visual children (a Popup's content).
        /// </summary>
        public static IEnumerable<T> FindChildrenByType<T>(this DependencyObject parent) where T : DependencyObject
        {
            var children = new List<DependencyObject>();
            if (parent is Visual)
            {
                for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
                    children.Add(VisualTreeHelper.GetChild(parent, i));
            }
            if (children.Count == 0)
            {
                foreach (object child in LogicalTreeHelper.GetChildren(parent))
                    if (child is DependencyObject dependencyObject) children.Add(dependencyObject);
            }
            foreach (DependencyObject child in children)
            {
                if (child is T match) yield return match;
                foreach (T descendant in child.FindChildrenByType<T>()) yield return descendant;
            }
        }

        /// <summary>
        /// The visual parent, or the logical parent where there is none (content elements, popups).
        /// </summary>
        public static DependencyObject GetParent(this DependencyObject child)
        {
            DependencyObject parent = (child is Visual) ? VisualTreeHelper.GetParent(child) : null;
            return parent ?? LogicalTreeHelper.GetParent(child);
        }
    }
}
