using System.Linq;
using System.Windows;
using System.Windows.Controls;
using MvvmFoundation.Wpf;
using EMViewerViewModel.ViewModel;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for WBSCopyTree.xaml
    /// </summary>
    public partial class WBSCopyTree : UserControl
    {
        #region Private Members
        Messenger myMsg;
        #endregion

        #region Constructor

        public WBSCopyTree()
        {
            InitializeComponent();
            myMsg = null;
        }

        #endregion

        #region Public Methods

        public void SetMessenger(Messenger msg)
        {
            myMsg = msg;
        }
        #endregion
        #region Private Methods

        #region Selection / Drag Drop Support

        #region Selection and Drag Support

        void OnItemSelected(object sender, RoutedEventArgs e)
        {
            // Without a leaf element the order sent stays 0.
            int newOrder = 0;
            // Selected is routed from the tree, so the sender here is not a TextBlock and this
            // branch is skipped.
            TextBlock myTB = sender as TextBlock;
            if (myTB != null)
            {
                WbsElementViewModel myWEVM = myTB.DataContext as WbsElementViewModel;
                if (myWEVM != null)
                {
                    // return if the WBS node has children, we don't allow users to copy to a node with children
                    if (myWEVM.HasChildren())
                        return;
                    newOrder = myWEVM.Order;
                }
            }
            // These messages go out on a new Messenger that has no registrations, not on the one
            // set through SetMessenger.
            Messenger tempMsg = new MvvmFoundation.Wpf.Messenger();
            tempMsg.NotifyColleagues("WbsCopyElementSelected", newOrder);
            tempMsg.NotifyColleagues("WbsCopyElementSelectedComplete");
        }

        private void TreeViewItem_RequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
        {
            // Keep the tree from scrolling items into view when they are selected
            e.Handled = true;
        }

        #endregion

        #endregion

        #endregion
    }
}
