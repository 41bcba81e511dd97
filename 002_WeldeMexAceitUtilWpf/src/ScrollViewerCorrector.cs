using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using WeldeMex.Aceit.Util.Wpf.Extensions;

namespace WeldeMex.Aceit.Util.Wpf
{
    /// <summary>
    /// Implements attached properties that correct and improve ScrollViewer behavior.
    /// </summary>
    /// <remarks>
    /// <para>
    /// When a control inside a ScrollViewer is focused, it requests to be brought into view,
    /// which can make the ScrollViewer scroll its content unexpectedly. The DontScrollIntoView
    /// attached property handles such requests so that no scrolling takes place.
    /// </para>
    /// <para>
    /// When the ScrollViewer's vertical-scrolling 'scrollBarMouseWheelScroll="false"'
    /// XAML attribute is set, mouse wheel events will still go to the ScrollViewer,
    ///IF the mouse is currently hovering over the ScrollViewer. However, the mouse
    /// wheel scrolling will only be enabled for the ScrollViewer, not pass through
    /// to the enclosing ScrollViewer, which still blocks mouse wheel events. ScrollViewerCorrector
    /// fixes this by allowing mouse wheel events to resume flow through the object
    /// hierarchy, only if the ScrollViewer does not scroll at all when it gets the
    /// original event (e.g., the ScrollViewer's scrollbar has reached its max extent
    /// in the direction the mouse wheel scroll is turning).
    /// </para>
    /// </remarks>
    public class ScrollViewerCorrector
    {
        /// <summary>
        /// Attach with FixScrolling="True" on a ScrollViewer only; the changed callback throws for
        /// any other element type.
        /// </summary>
        public static readonly DependencyProperty FixScrollingProperty =
            DependencyProperty.RegisterAttached("FixScrolling", typeof(bool), typeof(ScrollViewerCorrector),
                new FrameworkPropertyMetadata(false, OnFixScrollingPropertyChanged));

        /// <summary>
        /// May be attached to any FrameworkElement; the handler is removed again automatically when
        /// that element unloads.
        /// </summary>
        public static readonly DependencyProperty DontScrollIntoViewProperty =
            DependencyProperty.RegisterAttached("DontScrollIntoView", typeof(bool), typeof(ScrollViewerCorrector),
                new FrameworkPropertyMetadata(false, OnDontScrollIntoViewPropertyChanged));

        /// <summary>
        /// GetFixScrolling, SetFixScrolling, and OnFixScrollingPropertyChanged correct the problem with
        /// ScrollViewer not handling MouseWheel events properly when vertical scrolling is turned off.
        /// </summary>
        public static bool GetFixScrolling(DependencyObject obj)
        {
            return (bool)obj.GetValue(FixScrollingProperty);
        }

        public static void SetFixScrolling(DependencyObject obj, bool value)
        {
            obj.SetValue(FixScrollingProperty, value);
        }

        /// <summary>
        /// GetDontScrollIntoView, SetDontScrollIntoView, and OnDontScrollIntoViewPropertyChanged correct the problem with
        /// ScrollViewer scrolling when a control is brought into view upon focusing.
        /// </summary>
        public static bool GetDontScrollIntoView(DependencyObject obj)
        {
            return (bool)obj.GetValue(DontScrollIntoViewProperty);
        }

        public static void SetDontScrollIntoView(DependencyObject obj, bool value)
        {
            obj.SetValue(DontScrollIntoViewProperty, value);
        }

        /// <summary>
        /// Registers a PreviewMouseWheel event handler when the FixScrolling attached property is set to true.
        /// </summary>
        public static void OnFixScrollingPropertyChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Throwing here makes a misplaced attachment fail at load time rather than silently
            // doing nothing.
            if (!(sender is ScrollViewer))
                throw new ArgumentException("The dependency property can only be attached to a ScrollViewer", nameof(sender));

            ScrollViewer control = sender as ScrollViewer;
            // A true-to-true set does not raise a change, so the handler is never subscribed twice
            // by repeated sets.
            if ((bool)e.NewValue)
            {
                control.PreviewMouseWheel += OnPreviewMouseWheel;
            }
            else if (!(bool)e.NewValue)
            {
                control.PreviewMouseWheel -= OnPreviewMouseWheel;
            }

            return;
        }

        /// <summary>
        /// Registeres a RequestBringIntoView event handler when the DontScrollIntoView attached property is set to true.
        /// </summary>
        public static void OnDontScrollIntoViewPropertyChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Only FrameworkElement exposes both RequestBringIntoView and Unloaded, which this
            // property needs.
            if (!(sender is FrameworkElement))
                throw new ArgumentException("The dependency property can only be attached to a FrameworkElement", nameof(sender));

            FrameworkElement control = sender as FrameworkElement;
            if ((bool)e.NewValue)
            {
                control.RequestBringIntoView += OnRequestBringIntoView;
                // Unloaded unhooks the bring-into-view handler and Loaded hooks it again, so an
                // unloaded element keeps no subscription to bring-into-view requests.
                control.Unloaded += OnDontScrollIntoViewControlUnloaded;
                control.Loaded += OnDontScrollIntoViewControlLoaded;
            }
            else if (!(bool)e.NewValue)
            {
                control.RequestBringIntoView -= OnRequestBringIntoView;
                control.Unloaded -= OnDontScrollIntoViewControlUnloaded;
                control.Loaded -= OnDontScrollIntoViewControlLoaded;
            }

            return;
        }

        /// <summary>
        /// Handles the FixScrolling attached property's fixing of mouse scroll 
        /// with vertical scrolling paritally off.
        /// If the ScrollViewer currently does not scroll when the event comes in
        /// (e.g., vertical scrolling has reached the top or bottom of scroll range) then the
        /// event is left unhandled so it can be dealt with by the enclosing 
        /// parent ScrollViewer (so that parent's vertical scrolling works, when its child's scrolling is done.)
        /// </summary>
        static void OnPreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            // Handled events and sources that are not UIElements (for example content elements)
            // are left to normal routing.
            if (!e.Handled && sender != null && e.OriginalSource is UIElement)
            {
                ScrollViewer scrollControl = (sender as ScrollViewer);
                UIElement eventSource = (e.OriginalSource as UIElement);

                // While any popup inside the viewer is open, wheel events go through untouched so
                // a dropdown list can scroll itself.
                bool popupOpen = scrollControl.FindChildrenByType<Popup>().Any(p => p.IsOpen);

                if (!popupOpen)
                {
                    // Unattach this OnPreviewMouseWheel handler and manually
                    // raise the MouseWheelEvent on the sourceElement...
                    scrollControl.PreviewMouseWheel -= OnPreviewMouseWheel;
                    // The handler is detached around this call so re-raising the same args on a
                    // descendant does not re-enter this method for this viewer; if RaiseEvent
                    // throws, the handler stays detached.
                    eventSource.RaiseEvent(e);
                    scrollControl.PreviewMouseWheel += OnPreviewMouseWheel;

                    // If the event has not been handled by the child and this ScrollViewer
                    // can still scroll in the direction of the wheel, let it scroll by
                    // raising MouseWheelEvent on it; otherwise the event goes on to the parent.
                    if (!e.Handled &&
                        (e.Delta <= 0 || scrollControl.VerticalOffset != 0) &&
                        (e.Delta > 0 || scrollControl.VerticalOffset < (scrollControl.ExtentHeight - scrollControl.ViewportHeight)))
                    {
                        // The condition scrolls this viewer only if it can move in the wheel
                        // direction: positive Delta (wheel up) needs VerticalOffset above 0,
                        // negative Delta needs VerticalOffset below ExtentHeight - ViewportHeight.
                        // For example, with extent 500 and viewport 200, an offset of 300 is the
                        // bottom and a downward turn passes to the parent.
                        e.Handled = true;

                        // Raise a new MouseWheelEvent on this ScrollViewer...
                        var eventArg1 = new MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta)
                        {
                            RoutedEvent = UIElement.MouseWheelEvent,
                            Source = e.OriginalSource
                        };

                        (sender as FrameworkElement).RaiseEvent(eventArg1);
                    }
                    else if (!e.Handled)
                    {
                        UIElement parent = scrollControl.GetParent() as UIElement;
                        if (parent != null)
                        {
                            e.Handled = true;

                            // Raise a new MouseWheelEvent on the parent so the enclosing viewer scrolls...
                            var eventArg2 = new MouseWheelEventArgs(e.MouseDevice, e.Timestamp, e.Delta)
                            {
                                RoutedEvent = UIElement.MouseWheelEvent,
                                Source = sender
                            };

                            parent.RaiseEvent(eventArg2);
                        }
                    }
                }
            }
            return;
        }

        /// <summary>
        /// Scollviewer will attempt to scroll to element of keyboard focus (KeyboardFocusedElement).  This eliminates that scroll upon request brind into view.
        /// </summary>
        static void OnRequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
        {
            // A request raised by the element carrying the property itself is allowed, so explicit
            // BringIntoView calls on it still scroll.
            if (sender != e.TargetObject)
            {
                DependencyObject target = e.TargetObject;

                // A ScrollViewer asking to show an empty rect is suppressed outright.
                if (target is ScrollViewer && e.TargetRect == Rect.Empty)
                {
                    e.Handled = true;
                    return;
                }

                // The walk stops at the first ScrollViewer, so only requests from descendants
                // between the element and its nearest scroll host are swallowed.
                while (target != null && !(target is ScrollViewer))
                {
                    if (e.Handled)
                    {
                        break;
                    }

                    // The request is handled only when the sender is an ancestor of the target;
                    // requests from elsewhere in the tree pass through.
                    if (target == sender)
                    {
                        e.Handled = true;
                    }

                    target = target.GetParent();
                }
            }
        }

        private static void OnDontScrollIntoViewControlUnloaded(object sender, RoutedEventArgs e)
        {
            ((FrameworkElement)sender).RequestBringIntoView -= OnRequestBringIntoView;
        }

        private static void OnDontScrollIntoViewControlLoaded(object sender, RoutedEventArgs e)
        {
            FrameworkElement control = (FrameworkElement)sender;
            control.RequestBringIntoView -= OnRequestBringIntoView;
            control.RequestBringIntoView += OnRequestBringIntoView;
        }
    }
}
