using System.Windows;
using EMViewerViewModel.ViewModel;

namespace EMViewerTree
{
    /// <summary>
    /// Asks for the one percentage of a resource dropped on a WBS element; the view model takes it
    /// as the labor percent and copies it to the non-labor one.
    /// </summary>
    public partial class DetailedResourcePercentage : Window
    {
        private DetailedActivityAssignmentDlgViewModel myVM;

        public bool UserCanceled { get; set; }

        public DetailedResourcePercentage(DetailedActivityAssignmentDlgViewModel vm, Window owner)
        {
            InitializeComponent();
            myVM = vm;
            this.Owner = owner;
            UserCanceled = true;

            if (vm.ResourceInfo != null)
            {
                gridResource.ItemsSource = vm.ResourceInfo.DefaultView;
            }
            tbPercent.Text = vm.PercentLabor;
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            myVM.PercentLabor = tbPercent.Text;
            UserCanceled = false;
            this.Close();
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
