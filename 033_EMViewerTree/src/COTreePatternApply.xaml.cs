/*
 * Hosts a cost-object tree that acts as a drag source and offers a context-menu copy command. The
 * owner must call SetMessenger and SetMapperViewModel before the user interacts, because the
 * mouse-move and menu handlers use those fields without null checks. Dragging a text block sends
 * its item's unique id as a string with the Link effect. The menu command broadcasts
 * "LaunchWbsCopyDlg" with the cost object's id through the supplied messenger.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interop;
using MvvmFoundation.Wpf;
using EMViewerViewModel.ViewModel;


namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for COTreePatternApply.xaml
    /// </summary>
    public partial class COTreePatternApply : UserControl
    {
        private MvvmFoundation.Wpf.Messenger myMsg;
        private MainWindowViewModel myMVM;

        public COTreePatternApply()
        {
            InitializeComponent();
        }

        public void SetMessenger(MvvmFoundation.Wpf.Messenger inMsg)
        {
            myMsg = inMsg;
        }

        public void SetMapperViewModel(MainWindowViewModel mvm)
        {
            myMVM = mvm;
        }

        private void OnItemSelected(object sender, RoutedEventArgs e)
        {
            MvvmFoundation.Wpf.Messenger msger = new Messenger();
            msger.NotifyColleagues("TestMessage");

        }

        private void OnTreeMouseMove(object sender, MouseEventArgs e)
        {
            // A drag starts only when the view model reports that a drop can be performed;
            // otherwise the mouse move is ignored.
            if (!myMVM.CanRunPerformDrop())
            {
                return;
            }

            TextBlock tb = sender as TextBlock;
            if (tb != null)
            {
                // DoDragDrop blocks until the drop completes, so further mouse moves during the
                // same press do not start a second drag.
                if (e.LeftButton == MouseButtonState.Pressed)
                {
                    TreeViewItemViewModel myVM = tb.DataContext as TreeViewItemViewModel;
                    // The payload is the id as text rather than the view model, so a drop target
                    // must parse it back to find the item.
                    DragDrop.DoDragDrop(tb, myVM.UniqueId.ToString(), DragDropEffects.Link);
                }
            }
        }

        private void TreeViewItem_RequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
        {
            // Marking the request handled keeps the tree from scrolling to an item when it is
            // selected or focused.
            e.Handled = true;
        }

        private void CopyWbsforCO(object sender, RoutedEventArgs e)
        {
            // Nothing is sent when the sender is not a menu item or its data context is not a cost
            // object view model.
            MenuItem mi = sender as MenuItem;
            if (mi == null)
            {
                return;
            }
            TPCostObjectViewModel myCOObject = mi.DataContext as TPCostObjectViewModel;
            if (myCOObject == null)
            {
                return;
            }

            // Colleagues registered for "LaunchWbsCopyDlg" on this same messenger receive the cost
            // object id as the message parameter.
            myMsg.NotifyColleagues("LaunchWbsCopyDlg", myCOObject.CostObjectId);
        }
    }
}
