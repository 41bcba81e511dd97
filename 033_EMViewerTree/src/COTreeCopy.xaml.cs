/*
 * Hosts a tree view whose items are kept from scrolling themselves into view, and holds a
 * messenger handed in through SetMessenger.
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
    /// Interaction logic for COTreeCopy.xaml
    /// </summary>
    public partial class COTreeCopy : UserControl
    {
        private MvvmFoundation.Wpf.Messenger myMsg;

        public COTreeCopy()
        {
            InitializeComponent();
        }

        public void SetMessenger(MvvmFoundation.Wpf.Messenger inMsg)
        {
            myMsg = inMsg;
        }

        private void OnItemSelected(object sender, RoutedEventArgs e)
        {
        }

        private void OnTreeMouseMove(object sender, MouseEventArgs e)
        {
        }

        private void TreeViewItem_RequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
        {
            // Marking the request handled stops the enclosing ScrollViewer from scrolling to the
            // item, so the view does not jump when an item is selected or focused.
            e.Handled = true;
        }
    }
}
