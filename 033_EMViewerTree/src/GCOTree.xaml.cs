/*
 * Code-behind for a WPF tree control that passes mouse presses, releases and drags on tree items
 * to a MainWindowViewModel, and handles a context-menu command that clears an element's mapping.
 * SetMapperViewModel must be called before any mouse or menu handler runs, because those handlers
 * use the stored view model and messenger. A mouse down on a StackPanel reports the item with the
 * Ctrl key state and captures the mouse. A move on the selected item starts a drag carrying its
 * UniqueId as a string once the pointer comes within 2 units of the panel's edge, and a mouse up
 * releases capture.
 */
using System;
using EMViewerViewModel.ViewModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Controls.Primitives;
using MvvmFoundation.Wpf;

using System.Text.RegularExpressions;


namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for GCOTree.xaml
    /// </summary>
    public partial class GCOTree : UserControl
    {
        /// <summary>
        /// Receives the tree's mouse events and clear-mapping requests; it stays null until
        /// SetMapperViewModel runs.
        /// </summary>
        private EMViewerViewModel.ViewModel.MainWindowViewModel myMVM;
        /// <summary>
        /// Used after a mapping is cleared to send the LoadAssignmentDataToGrid notification.
        /// </summary>
        private Messenger myMsg;
        /// <summary>
        /// Set by the first drag move so the mouse-down is reported to the view model only once per
        /// gesture; cleared when a drag starts.
        /// </summary>
        private Boolean inMotion;
        /// <summary>
        /// Set when a drag starts so later moves in the same press do not start another DoDragDrop;
        /// cleared on the next mouse down or up.
        /// </summary>
        private Boolean SPHit;
        public GCOTree()
        {
            InitializeComponent();
            this.inMotion = false;
            this.SPHit = false;
        }
        public void SetMapperViewModel (MainWindowViewModel mvm, Messenger inMsg)
        {
            this.myMVM = mvm;
            this.myMsg = inMsg;
        }
        private void OnItemSelected(object sender, RoutedEventArgs e)
        {
            // Sends on a new Messenger, not on the one stored by SetMapperViewModel.
            Messenger GCOMsg = new Messenger();
            GCOMsg.NotifyColleagues("TestMessage");
        }
        private void OnTreeMouseMove(object sender, MouseEventArgs e)
        {
        }
        private void NOMouseMove (object sender, MouseEventArgs e)
        {
            // Marking the move handled keeps it from routing further up the tree.
            e.Handled = true;
        }
        private void TreeViewItem_RequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
        {
            // Marking the request handled stops enclosing scroll viewers from scrolling the item
            // into view when it gets focus.
            e.Handled = true;
        }
        private void TextBlock_MouseDown(object sender, MouseButtonEventArgs e)
        {
            this.InternalMouseDown(sender);
        }
        private void TextBlock_MouseUp(object sender, MouseButtonEventArgs e)
        {
            InternalMouseUp(sender);
        }
        private void StackPanel_MouseMove(object sender, MouseEventArgs e)
        {
            this.InternalManageDragStackPanel(sender, e);
        }
        private void COClearMapping_Click(object sender, RoutedEventArgs e)
        {
            // The dialog must be confirmed first; cancelling returns before anything is cleared.
            ClearMappingConfirm cConfirm = new ClearMappingConfirm(Application.Current.MainWindow);
            cConfirm.DisplayIncludeChildren(false);
            cConfirm.ShowDialog();
            if (cConfirm.isCancled) return;


            MenuItem mi = sender as MenuItem;
            if (mi == null) return;

            // The id comes from whichever of the cost object, activity or resource view model is
            // the menu item's DataContext; any other DataContext leaves Guid.Empty, and nothing
            // happens.
            Guid MUID = Guid.Empty;
            GcoCostObjectViewModel gcoCost = mi.DataContext as GcoCostObjectViewModel;
            if (gcoCost == null)
            {
                GcoActivityViewModel gcoActivity = mi.DataContext as GcoActivityViewModel;
                if (gcoActivity == null)
                {
                    GcoResourceViewModel gcoResource = mi.DataContext as GcoResourceViewModel;
                    if (gcoResource != null) MUID = gcoResource.UniqueId;
                }
                else
                    MUID = gcoActivity.UniqueId;
            }
            else
                MUID = gcoCost.UniqueId;

            if (MUID != Guid.Empty)
            {
                // The element is cleared first, and then the grid is told to reload so it shows
                // the change.
                this.myMVM.GlobalElementCleared(MUID);
                this.myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
            }
        }

        private void InternalMouseDown(object sender)
        {

            this.SPHit = false;
            // Acts only when the sender is a StackPanel.
            StackPanel sp = sender as StackPanel;
            if (sp == null) return;

            Boolean ctrlDwn = false;
            // The Ctrl state is passed along so the view model can tell a Ctrl-click from a plain
            // click.
            if (Keyboard.IsKeyDown(Key.LeftCtrl)|| Keyboard.IsKeyDown(Key.RightCtrl)) ctrlDwn = true;

            GcoTreeViewItemViewModel nlsItemViewModel = sp.DataContext as GcoTreeViewItemViewModel;

            this.myMVM.GcoTreeMouseDown(ctrlDwn, nlsItemViewModel);
            // Capturing keeps mouse moves coming to this panel after the pointer leaves it, which
            // lets the edge test in InternalManageDragStackPanel see positions past the border.
            Mouse.Capture(sp);
        }

        private void InternalMouseUp(object sender)
        {
            this.SPHit = false;
            StackPanel sp = sender as StackPanel;
            if (sp == null) return;


            GcoTreeViewItemViewModel nlsItemViewModel = sp.DataContext as GcoTreeViewItemViewModel;

            this.myMVM.GcoTreeMouseUp(nlsItemViewModel);
            // Ends the capture that InternalMouseDown started.
            Mouse.Capture(null);
        }


        private void InternalMouseMove(object sender, MouseEventArgs e)
        {
            if (!this.myMVM.CanRunPerformDrop()) return;

            TextBlock myTextBlock = sender as TextBlock;
          
            GcoTreeViewItemViewModel nlsItemViewModel = myTextBlock.DataContext as GcoTreeViewItemViewModel;

            if (nlsItemViewModel == null || !nlsItemViewModel.IsSelected) return;

            if (myTextBlock != null && e.LeftButton == MouseButtonState.Pressed)
            {
                Boolean ctrlDwn = false;
                if (Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl)) ctrlDwn = true;

                Point pt = e.GetPosition(myTextBlock);
                double bdW = 2;
                double hiX = myTextBlock.ActualWidth  - bdW;
                double hiY = myTextBlock.ActualHeight  - bdW;

                 this.myMVM.GcoTreeMouseDown(ctrlDwn,nlsItemViewModel);

                if (pt.X < bdW || pt.X > hiX || pt.Y < bdW || pt.Y > hiY)
                {
                    this.myMVM.SetGcoTreeDragDropInitiated();
                    this.myMVM.GcoTreeMouseUp(nlsItemViewModel);  //Need to do this to toggle selector
                    DragDrop.DoDragDrop(myTextBlock, nlsItemViewModel.UniqueId.ToString(), DragDropEffects.Copy | DragDropEffects.Link);
                }
            }


        }


        /// <summary>
        /// Example: on a 200 by 20 panel, hiX is 198 and hiY is 18, so a move to (199, 10) starts a
        /// drag while (100, 10) does not.
        /// </summary>
        private void InternalManageDragStackPanel(object sender, MouseEventArgs e)
        {
            // Nothing happens while the view model refuses drops.
            if (!this.myMVM.CanRunPerformDrop()) return;

            StackPanel myStackPanel = sender as StackPanel;
            GcoTreeViewItemViewModel nlsItemViewModel = myStackPanel.DataContext as GcoTreeViewItemViewModel;
            if (nlsItemViewModel == null || !nlsItemViewModel.IsSelected) return;

            if (myStackPanel != null && e.LeftButton == MouseButtonState.Pressed)
            {
                Boolean ctrlDwn = false;
                if (Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl)) ctrlDwn = true;

                Point pt = e.GetPosition(myStackPanel); 
                double bdW = 2;
                double hiX = myStackPanel.ActualWidth - bdW;
                double hiY = myStackPanel.ActualHeight - bdW;

                // Only the first move of a gesture reports a mouse-down.
                if (this.inMotion == false)
                {
                    this.inMotion = true;
                    this.myMVM.GcoTreeMouseDown(ctrlDwn, nlsItemViewModel);
                }

                // The drag starts only when the pointer is within bdW of an edge or outside the
                // panel.
                if (pt.X < bdW || pt.X > hiX || pt.Y < bdW || pt.Y > hiY)
                {
                    if (this.SPHit == false)
                    {
                        this.SPHit = true;
                        this.inMotion = false;
                        this.myMVM.SetGcoTreeDragDropInitiated();
                        this.myMVM.GcoTreeMouseUp(nlsItemViewModel);  //Need to do this to toggle selector
                        // DoDragDrop does not return until the drop ends; the target receives the
                        // UniqueId string and may copy or link it.
                        DragDrop.DoDragDrop(myStackPanel, nlsItemViewModel.UniqueId.ToString(), DragDropEffects.Copy | DragDropEffects.Link);
                        // Releases the capture from mouse down, since the drag has taken over the
                        // gesture.
                        Mouse.Capture(null);
                    }
                }
            }


        }
    }
}
