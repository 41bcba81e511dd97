/*
 * Code-behind for a tree of cost objects that passes mouse, drag and context-menu actions to a
 * MainWindowViewModel and a Messenger. Call SetMessenger and SetMapperViewModel before the user
 * interacts with the tree, because the handlers use myMsg and myMVM without checking for null. A
 * mouse press or release on an item's StackPanel goes to COTreeMouseDown or COTreeMouseUp. Moving
 * the mouse with the left button held over a selected item starts a drag once the pointer comes
 * within 2 units of the panel's edge. The dragged data is the item's UniqueId as a string. The
 * inMotion and SPHit flags make sure a single press starts at most one drag.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;

using MvvmFoundation.Wpf;

using EMViewerViewModel;
using EMViewerViewModel.ViewModel;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for COTree.xaml
    /// </summary>
    public partial class COTree : UserControl
    {
        #region Class Members
        private Messenger myMsg;

        private MainWindowViewModel myMVM;

        /// <summary>
        /// Set on the first drag-qualifying move and cleared only when a drag starts, so
        /// COTreeMouseDown runs once per drag gesture, not on every move.
        /// </summary>
        private bool inMotion;
        /// <summary>
        /// Set when a drag starts so later moves during the same press do not start another;
        /// cleared again on every mouse down and mouse up.
        /// </summary>
        private bool SPHit;

        /// <summary>
        /// Kept in a field so the delegate passed to Register stays referenced by this control.
        /// </summary>
        private Action<Guid> msgBringCOTreeElementIntoView;

        #endregion


        #region Class Methods
        public COTree()
        {
            InitializeComponent();
            inMotion = false;
            SPHit = false;
        }

        /// <summary>
        /// Passing null leaves the handler unregistered, and the menu handlers that notify myMsg
        /// then have no messenger.
        /// </summary>
        public void SetMessenger(Messenger inMsg)
        {
            myMsg = inMsg;
            if (myMsg != null)
            {
                msgBringCOTreeElementIntoView = (Guid id) => this.BringCOElementIntoView(id);

                // register the tree view to focus the selected member
                myMsg.Register("BringCOElementIntoFocus", msgBringCOTreeElementIntoView);
            }
        }

        public void SetMapperViewModel(MainWindowViewModel mvm)
        {
            myMVM = mvm;
        }

        /// <summary>
        /// Looks up the view-model item by id and selects it. Selection is the only effect; the
        /// tree reacts through its binding to IsSelected.
        /// </summary>
        internal void BringCOElementIntoView(Guid id)
        {
            TreeViewItemViewModel modelItem;
            modelItem = myMVM.GetCOTreeViewForFocus(id);

            modelItem.IsSelected = true;
        }
        #endregion

        #region Event Handlers

        void OnItemSelected(object sender, RoutedEventArgs e)
        {
            // Sends "TestMessage" through a new Messenger instance rather than myMsg.
            Messenger m = new Messenger();
            m.NotifyColleagues("TestMessage");
        }

        private void OnTreeMouseMove(object sender, MouseEventArgs e)
        {
        }

        private void TreeViewItem_RequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
        {
            // Marking the request handled stops a tree item's bring-into-view request from going
            // any further.
            e.Handled = true;
        }

        /// <summary>
        /// Context-menu handler. The menu item's DataContext must be a TPCostObjectViewModel; if it
        /// is not, nothing happens. Otherwise its CostObjectId goes out with "LaunchWbsCopyDlg".
        /// </summary>
        private void CopyWbsforCO(object sender, RoutedEventArgs e)
        {
            MenuItem menu = sender as MenuItem;

            if (menu == null)
                return;

            TPCostObjectViewModel itm = menu.DataContext as TPCostObjectViewModel;
            if (itm == null)
                return;

            myMsg.NotifyColleagues("LaunchWbsCopyDlg", itm.CostObjectId);
        }

        private void TextBlock_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Despite the handler names, the helpers act only when the sender is a StackPanel.
            InternalMouseDown(sender);
        }

        private void TextBlock_MouseUp(object sender, MouseButtonEventArgs e)
        {
            InternalMouseUp(sender);
        }

        private void StackPanel_MouseMove(object sender, MouseEventArgs e)
        {
            InternalManageDragStackPanel(sender, e);
        }

        #endregion

        #region TreeView Drag/Drop

        /// <summary>
        /// Runs in this order: permission check, confirmation dialog, then the menu-item checks.
        /// The user is asked to confirm before the target item is resolved. After clearing,
        /// "LoadAssignmentDataToGrid" asks the grid to reload.
        /// </summary>
        private void COClearMapping_Click (object sender, RoutedEventArgs e)
        {
            if (!myMVM.CommonCommandControl.CanRunCommand(EMViewerViewModel.ViewModel.CommandControl.Commands.MakeAssignment))
                return;
            ClearMappingConfirm theConfirmDlg = new ClearMappingConfirm(App.Current.MainWindow);
            theConfirmDlg.ShowDialog();
            // isCancled is set only by the dialog's Cancel button; closing the dialog from its
            // title bar continues with the clear.
            if (theConfirmDlg.isCancled)
                return;

            MenuItem menu = sender as MenuItem;

            if (menu == null)
                return;

            TPCostObjectViewModel itm = menu.DataContext as TPCostObjectViewModel;
            if (itm == null)
                return;

            myMVM.ClearCOAssignments(itm, theConfirmDlg.incChildren);

            myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
        }


        /// <summary>
        /// Passes whether either Ctrl key is held, then captures the mouse so the matching release
        /// reaches this same panel.
        /// </summary>
        private void InternalMouseDown(object sender)
        {
            SPHit = false;
            StackPanel tbl = sender as StackPanel;
            if (tbl == null)
                return;

            bool ctrlKeyUp = false;

            if (Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl))
                ctrlKeyUp = true;

            TreeViewItemViewModel itm = tbl.DataContext as TreeViewItemViewModel;
            if (itm != null)
            {
                myMVM.COTreeMouseDown(ctrlKeyUp, itm);
                Mouse.Capture(tbl);
            }
        }

        private void InternalMouseUp(object sender)
        {
            SPHit = false;
            StackPanel tbl = sender as StackPanel;
            if (tbl == null)
                return;
            TreeViewItemViewModel itm = tbl.DataContext as TreeViewItemViewModel;
            if (itm != null)
            {
                myMVM.COTreeMouseUp(itm);
                // Releases the capture taken in InternalMouseDown.
                Mouse.Capture(null);
            }
        }

        /// <summary>
        /// Helper method for drag drop implementation with CO tree.
        /// </summary>
        private void InternalManageDrag(object sender, MouseEventArgs e)
        {
            // Works like InternalManageDragStackPanel but has no inMotion or SPHit guard, so it
            // calls COTreeMouseDown on every qualifying move.
            if (!myMVM.CanRunPerformDrop())
                return;

            TextBlock tbl = sender as TextBlock;

            TreeViewItemViewModel itm = tbl.DataContext as TreeViewItemViewModel;
            if (itm == null || !itm.IsSelected)
                return;
            
            if (tbl != null && e.LeftButton == MouseButtonState.Pressed)
            {
                bool ctrlKeyUp = false;

                if (Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl))
                    ctrlKeyUp = true;
                
                Point iPoint = e.GetPosition(tbl);
                double moveSpace = 2;
                double AW = tbl.ActualWidth - moveSpace;
                double AH = tbl.ActualHeight - moveSpace;
            
                myMVM.COTreeMouseDown(ctrlKeyUp, itm);

                // Edge test, for example with ActualWidth 100: AW is 98, so X of 1 or 99 starts a
                // drag and X of 50 does not.
                if (iPoint.X < moveSpace || iPoint.X > AW || iPoint.Y < moveSpace || iPoint.Y > AH)
                {
                    myMVM.SetCOTreeDragDropInitiated();
                    myMVM.COTreeMouseUp(itm);
                    
                    DragDrop.DoDragDrop(tbl, itm.UniqueId.ToString(), DragDropEffects.Copy | DragDropEffects.Link);
                }
            }
        }

        /// <summary>
        /// Drag helper behind StackPanel_MouseMove; it runs only for a selected item while the left
        /// button is held.
        /// </summary>
        private void InternalManageDragStackPanel(object sender, MouseEventArgs e)
        {
            if (!myMVM.CanRunPerformDrop())
                return;

            StackPanel tbl = sender as StackPanel;

            TreeViewItemViewModel itm = tbl.DataContext as TreeViewItemViewModel;
            if (itm == null || !itm.IsSelected)
                return;

            if (tbl != null && e.LeftButton == MouseButtonState.Pressed)
            {
                bool ctrlKeyUp = false;

                if (Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl))
                    ctrlKeyUp = true;

                Point iPoint = e.GetPosition(tbl);
                double moveSpace = 2;
                double AW = tbl.ActualWidth - moveSpace;
                double AH = tbl.ActualHeight - moveSpace;
                

                // The first move of a gesture repeats the press in the view model with the current
                // Ctrl state.
                if (!inMotion)
                {
                    inMotion = true;
                    myMVM.COTreeMouseDown(ctrlKeyUp, itm);
                }
                // True when the pointer is within moveSpace (2) of any edge, for example Y above
                // AH on a 20-high panel means Y above 18.
                if (iPoint.X < moveSpace || iPoint.X > AW || iPoint.Y < moveSpace || iPoint.Y > AH)
                {
                    if (!SPHit)
                    {
                        SPHit = true;
                        inMotion = false;
                        // Marks the drag as started and ends the press in the view model before
                        // the blocking DoDragDrop call.
                        myMVM.SetCOTreeDragDropInitiated();
                        myMVM.COTreeMouseUp(itm);
                        DragDrop.DoDragDrop(tbl, itm.UniqueId.ToString(), DragDropEffects.Copy | DragDropEffects.Link);

                        // DoDragDrop returns only when the drop finishes, so the capture from
                        // mouse down is released afterwards.
                        Mouse.Capture(null);
                    }
                }
            }
        }
        #endregion

    }
}
