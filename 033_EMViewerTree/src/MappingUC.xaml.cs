/*
 * Reports the name of the tab selected in the tree tab control to the MainWindowViewModel that
 * serves as this control's DataContext.
 */
using System.Windows;
using System.Windows.Controls;
using System.Data.OleDb;

using EMViewerViewModel.ViewModel;
using MvvmFoundation.Wpf;
using Microsoft.Win32;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for MappingUC.xaml
    /// </summary>
    public partial class MappingUC : UserControl
    {
        public MappingUC()
        {
            InitializeComponent();
        }

        private void TabControl_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // If DataContext is not a MainWindowViewModel, the as-cast yields null and nothing is
            // reported.
            MainWindowViewModel lVM = DataContext as MainWindowViewModel;
            if (lVM != null)
            {
                // Selected items that are not TabItems are skipped, and the TabItem's Name is what
                // is passed on.
                TabItem lTab = myTreeTabControl.SelectedItem as TabItem;
                if (lTab != null)
                {
                    lVM.PbsTabSelected(lTab.Name);
                }
            }
            // Marking the routed event handled stops it bubbling to ancestor elements, even when
            // nothing was reported.
            e.Handled = true;
        }


    }
}
