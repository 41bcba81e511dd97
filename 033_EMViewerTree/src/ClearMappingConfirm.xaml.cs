/*
 * Confirmation dialog for clearing mappings. OK copies the "include children" checkbox into
 * incChildren, and Cancel sets isCancled. Callers read both public fields after ShowDialog
 * returns. Closing from the title bar leaves isCancled false.
 */
using System.Windows;
using System.Windows.Controls;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for ClearMappingConfirm.xaml
    /// </summary>
    public partial class ClearMappingConfirm : Window
    {
        public bool isCancled;

        public bool incChildren;

        public ClearMappingConfirm(Window owner)
        {
            InitializeComponent();
            
            isCancled = false;
            incChildren = false;
            this.Owner = owner;
        }

        /// <summary>
        /// Hidden keeps the checkbox's layout space, unlike Collapsed.
        /// </summary>
        public void DisplayIncludeChildren (bool dispIncChildren)
        {
            if (!dispIncChildren)
                ckbx_ClearMapping.Visibility = System.Windows.Visibility.Hidden;
            else
                ckbx_ClearMapping.Visibility = System.Windows.Visibility.Visible;
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            // A null IsChecked, the indeterminate state, counts as false.
            incChildren = ckbx_ClearMapping.IsChecked.HasValue ? (bool)ckbx_ClearMapping.IsChecked : false;
            this.Close();
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            isCancled = true;
            this.Close();
        }
    }
}
