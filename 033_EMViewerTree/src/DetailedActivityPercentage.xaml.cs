using System.Windows;
using EMViewerViewModel.ViewModel;
using LaunchPadUtility;

namespace EMViewerTree
{
    /// <summary>
    /// Asks for the labor and non-labor percentages (or labor hours) of an activity dropped on a
    /// WBS element, showing the activity's resources.
    /// </summary>
    public partial class DetailedActivityPercentage : Window
    {
        private DetailedActivityAssignmentDlgViewModel myVM;

        public bool UserCanceled { get; set; }

        public DetailedActivityPercentage(DetailedActivityAssignmentDlgViewModel vm, IStringMapper sm, Window owner)
        {
            InitializeComponent();
            myVM = vm;
            this.Owner = owner;
            // Closing by the title bar counts as cancel, like the other percentage dialog.
            UserCanceled = true;

            lblResDetail.Text = sm.GetValue("DetailActPer_ResDetail");
            lblLaborPercent.Text = sm.GetValue("DetailActPer_AskLaborPercetage");
            lblNonLaborPercent.Text = sm.GetValue("DetailActPer_AskNonLaborPercent");
            ckbxHours.Content = sm.GetValue("DetailActPer_CkboxProvideHours");
            lblLaborHours.Text = sm.GetValue("DetailActPer_AskLaborHours");

            if (vm.ResourceInfo != null)
            {
                gridResources.ItemsSource = vm.ResourceInfo.DefaultView;
            }
            tbLaborPercent.Text = vm.PercentLabor;
            tbNonLaborPercent.Text = vm.PercentNonLabor;
            tbLaborHours.Text = vm.HoursLabor;
            ckbxHours.IsChecked = vm.HoursSpecified;

            vm.HoursSpecifiedFlippedEvent += (s, e) => { tbLaborHours.IsEnabled = e.Msg; tbLaborPercent.IsEnabled = !e.Msg; };
        }

        private void ckbxHours_Click(object sender, RoutedEventArgs e)
        {
            myVM.HoursSpeifiedFlipped(ckbxHours.IsChecked == true);
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            myVM.PercentLabor = tbLaborPercent.Text;
            myVM.PercentNonLabor = tbNonLaborPercent.Text;
            myVM.HoursLabor = tbLaborHours.Text;
            UserCanceled = false;
            this.Close();
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
