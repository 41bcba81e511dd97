using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using MvvmFoundation.Wpf;
using EMViewerViewModel.ViewModel;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for PBSTree.xaml
    /// </summary>
    public partial class PBSTree : UserControl
    {
        #region Private Members
        /// <summary>
        /// The messenger is shared with the other views and must be set through SetMessenger before
        /// any tree event fires, since the handlers call it without a null check.
        /// </summary>
        Messenger myMsg;
        EMViewerViewModel.ViewModel.MainWindowViewModel myMVM;
        /// <summary>
        /// True between the first drag-sized move and the start of the drag, so PbsTreeMouseDown is
        /// sent once per gesture rather than on every mouse move.
        /// </summary>
        bool inMotion;          // motion flag
        /// <summary>
        /// Set once a drag has started from a stack panel, so further moves in the same press do
        /// not start a second DoDragDrop; mouse down and mouse up clear it.
        /// </summary>
        bool SPHit;             // SP hit once flag
        List<TreeViewItem> treeViewItems;
        /// <summary>
        /// Held in a field so the delegate given to the messenger stays reachable for as long as
        /// this control lives.
        /// </summary>
        Action<Guid> msgBringPbsTreeElementIntoView;

        #endregion

        #region Constructor

        public PBSTree()
        {
            InitializeComponent();
            inMotion = false;
            SPHit = false;
            treeViewItems = new List<TreeViewItem>();
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Set the PBS tree messenger
        /// </summary>
        /// <param name="inMsg">Messenger</param>
        public void SetMessenger(Messenger inMsg)
        {
            myMsg = inMsg;
            if (myMsg != null)
            {
                // Registering only when a messenger is supplied means a null messenger leaves the
                // control without the focus request.
                msgBringPbsTreeElementIntoView = BringPbsElementIntoView;
                myMsg.Register<Guid>("BringPbsElementIntoFocus", msgBringPbsTreeElementIntoView);
            }
        }

        /// <summary>
        /// Set the view model
        /// </summary>
        /// <param name="mvm">Main View Model</param>
        public void SetMapperViewModel(MainWindowViewModel mvm)
        {
            myMVM = mvm;
        }
        #endregion
        #region Private Methods

        /// <summary>
        /// Bring Pbs Tree Element into focus
        /// </summary>
        /// <param name="id">the guid of element to focus</param>
        internal void BringPbsElementIntoView(Guid id)
        {
            //
            // This isn't perfect. Can't call it from the view model, because of the treeview being able to expand and we need that to be triggered from the tree view, not by direct binding
            //
            TreeViewItemViewModel itemToFocus = myMVM.GetPbsTreeViewForFocus(id);
            // Only the direct parent is expanded, so an item nested more than one level below a
            // collapsed node can be selected while still hidden.
            if (itemToFocus.Parent != null)
                itemToFocus.Parent.IsExpanded = true;
            // Setting IsSelected through the two-way container binding raises OnItemSelected,
            // which broadcasts the selection like a user click.
            itemToFocus.IsSelected = true;
        }

        /// <summary>
        /// Clear the assignments for an Activity
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ClearMappingForActivity(object sender, RoutedEventArgs e)
        {
            Button myButton = sender as Button;
            if (myButton == null)
                return;
            TPActivityViewModel myActivity = myButton.DataContext as TPActivityViewModel;
            if (myActivity == null)
                return;
            myActivity.ClearAssignments();
            // Marked dirty before the grid reload so the project counts as changed even if the
            // reload fails.
            myMVM.ProjectDirtyStatusChanged(true);
            myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
        }

        /// <summary>
        /// Clear the assignments for a Resource
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ClearMappingForResource(object sender, RoutedEventArgs e)
        {
            Button myButton = sender as Button;
            if (myButton == null)
                return;
            TPResourceViewModel myResource = myButton.DataContext as TPResourceViewModel;
            if (myResource == null)
                return;
            myResource.ClearAssignments();
            myMVM.ProjectDirtyStatusChanged(true);
            myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
        }

        #region Selection / Drag Drop Support

        #region Selection and Drag Support

        /// <summary>
        /// This is called when an element in the PBS is explicitly selected
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void OnItemSelected(object sender, RoutedEventArgs e)
        {
            // A bit of a cheat here, but this way there no need to change the tree views when the grid selection changes different PBS items for the splitter
            myMsg.NotifyColleagues("PBSTreeItemsCleared");
            // Selected is routed, so OriginalSource is the TreeViewItem that was selected, not the
            // tree that handles the event.
            TreeViewItem tvi = (TreeViewItem)e.OriginalSource;
            TPCostObjectViewModel tpcovm = tvi.DataContext as TPCostObjectViewModel;
            if (tpcovm != null)
            {
                myMsg.NotifyColleagues("COTreeItemSelected", tpcovm.CostObjectId);
                return;
            }
            TPActivityViewModel tpavm = tvi.DataContext as TPActivityViewModel;
            if (tpavm != null)
            {
                // Selecting an activity also reports its parent cost object, so listeners keyed on
                // the cost object stay in step.
                myMsg.NotifyColleagues("COTreeItemSelected", tpavm.GetParentCOId());
                myMsg.NotifyColleagues("ActTreeItemSelected", tpavm.Id);
                return;
            }
            TPResourceViewModel tprvm = tvi.DataContext as TPResourceViewModel;
            if (tprvm != null)
            {
                // A resource reports the whole chain, cost object then activity then resource, in
                // that order.
                myMsg.NotifyColleagues("COTreeItemSelected", tprvm.GetParentCOId());
                myMsg.NotifyColleagues("ActTreeItemSelected", tprvm.GetActId());
                myMsg.NotifyColleagues("ResTreeItemSelected", tprvm.Id);
                return;
            }
        }

        /// <summary>
        /// Mouse move over an item's text; nothing is done here
        /// </summary>
        /// <param name="sender">The mouse move source</param>
        /// <param name="e">Event Args</param>
        private void OnTreeMouseMove(object sender, MouseEventArgs e)
        {
        }



        #endregion

        #region Drag Events

        /// <summary>
        /// Handle the On down event from the TextBlocks and buttons.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void TextBlock_MouseDown(object sender, MouseButtonEventArgs e)
        {
            InternalMouseDown(sender);
        }

        /// <summary>
        /// Manage the local MouseUp Event 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void TextBlock_MouseUp(object sender, MouseButtonEventArgs e)
        {
            InternalMouseUp(sender);
        }

        /// <summary>
        /// Handle the ondrag over event from the text blocks 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void TextBlock_DragOver(object sender, DragEventArgs e)
        {
        }

        /// <summary>
        /// Handle the onmouse move event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void StackPanel_MouseMove(object sender, MouseEventArgs e)
        {
			InternalManageDragStackPanel(sender, e);
        }

        /// <summary>
        /// Handle the mouse down from the TextBlocks
        /// </summary>
        /// <param name="sender"></param>
        private void InternalMouseDown(object sender)
        {
            // Each new press clears the one-drag guard so a fresh drag can start.
            SPHit = false;
            StackPanel myTB = sender as StackPanel;
            if (myTB == null)
                return;
            bool conToggled = false;
            // Either Ctrl key makes the press a toggle, which is passed to the view model as a
            // multi-select flag.
            if ((Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl)))
            {
                conToggled = true;
            }
            TreeViewItemViewModel item = myTB.DataContext as TreeViewItemViewModel;
            myMVM.PbsTreeMouseDown(conToggled, item);
			
			// Capture keeps MouseMove and MouseUp coming to this panel when the pointer leaves it,
			// which the edge test needs.
			Mouse.Capture(myTB);
        }

        /// <summary>
        /// Handle the Mouse Up from the TextBlocks
        /// </summary>
        /// <param name="sender"></param>
        private void InternalMouseUp(object sender)
        {
            SPHit = false;
            StackPanel myTB = sender as StackPanel;
            if (myTB == null)
                return;

            TreeViewItemViewModel item = myTB.DataContext as TreeViewItemViewModel;

            myMVM.PbsTreeMouseUp(item);

			// Releasing capture hands mouse input back to the rest of the window.
			Mouse.Capture(null);
			
        }

        /// <summary>
        /// Check for windowing drag drop events
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void InternalManageDrag(object sender, MouseEventArgs e)
        {
			if (!myMVM.CanRunPerformDrop())
                return;

            TextBlock myTB = sender as TextBlock;
            TreeViewItemViewModel item = myTB.DataContext as TreeViewItemViewModel;
            if(item == null || !item.IsSelected)
                return;
            if (myTB != null && e.LeftButton == MouseButtonState.Pressed)
            {
                bool conToggled = false;
                if ((Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl)))
                {
                    conToggled = true;
                }

                // Don't start a drag IF we are too close to the edge
                Point pos = e.GetPosition(myTB);
                // The drag starts once the pointer is within 2 units of an edge; for a panel 100
                // by 20 that means X below 2 or above 98, or Y below 2 or above 18.
                double width = 2;

                double fxe = myTB.ActualWidth - width;
                double fhe = myTB.ActualHeight - width;

                if (!inMotion)
                {
                    inMotion = true;
                    // The first qualifying move sends a mouse down with the current Ctrl state
                    // before any drag begins.
                    myMVM.PbsTreeMouseDown(conToggled, item);
                }

                // Leaving the inner band is what separates dragging an item out from pressing
                // inside it.
                if (pos.X < width || pos.X > fxe || pos.Y < width || pos.Y > fhe)
                {
                    inMotion = false;
                    myMVM.SetPbsTreeDragDropInitiated();
					// The view model gets a mouse up before DoDragDrop because DoDragDrop blocks
					// until the drop ends, and the normal mouse up is not delivered during it.
					myMVM.PbsTreeMouseUp(item);
					
                    // The payload is only the item's UniqueId as a string; drop targets must
                    // resolve the item from that id.
                    DragDrop.DoDragDrop(myTB, item.UniqueId.ToString(), DragDropEffects.Copy | DragDropEffects.Link);
                }
            }
        }


        /// <summary>
        /// Check for windowing drag drop events
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void InternalManageDragStackPanel(object sender, MouseEventArgs e)
        {
			if (!myMVM.CanRunPerformDrop())
                return;

            StackPanel myTB = sender as StackPanel;
            TreeViewItemViewModel item = myTB.DataContext as TreeViewItemViewModel;
            // Only an item that is already selected can be dragged, so a press must first select
            // it through the mouse down path.
            if (item == null || !item.IsSelected)
                return;
            if (myTB != null && e.LeftButton == MouseButtonState.Pressed)
            {
                bool conToggled = false;
                if ((Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl)))
                {
                    conToggled = true;
                }

                // Don't start a drag IF we are too close to the edge
                Point pos = e.GetPosition(myTB);
                double width = 2;

                double fxe = myTB.ActualWidth - width;
                double fhe = myTB.ActualHeight - width;

                if (!inMotion)
                {
                    inMotion = true;
                    myMVM.PbsTreeMouseDown(conToggled, item);
                }

                if (pos.X < width || pos.X > fxe || pos.Y < width || pos.Y > fhe)
                {
                    // Without this guard each move outside the band would start another drag in
                    // the same press.
                    if (!SPHit)
                    {
                        SPHit = true;
                        inMotion = false;
                        myMVM.SetPbsTreeDragDropInitiated();
                        myMVM.PbsTreeMouseUp(item);

                        DragDrop.DoDragDrop(myTB, item.UniqueId.ToString(), DragDropEffects.Copy | DragDropEffects.Link);
						
						// Capture was taken on mouse down; it is released here because the mouse
						// up that would release it was used up by the drag.
						Mouse.Capture(null);
                    }
                }
            }
        }

        #endregion

        #endregion

        #endregion
    }
}
