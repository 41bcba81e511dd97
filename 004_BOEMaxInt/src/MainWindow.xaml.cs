/*
 * Code-behind for the modal estimate picker. Grid selection changes are forwarded to the view
 * model as a row index. Each button and the double-click handler close the window, which lets
 * App.OnStartup continue past ShowDialog.
 */
namespace BOEMaxInt
{
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using BOEMaxInt.ViewModel;
    using BOEMaxInt.BL;
    using BOEMaxInt.Domain;

    
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Holds the selected row index as text, or an empty string after the Close button.
        /// </summary>
        public string SelectedEstimate { get; set; }

        public MainWindow()
        {
            InitializeComponent();
            SelectedEstimate = null;
        }

        private void OnItemSelected(object sender, SelectionChangedEventArgs e)
        {
            DataGrid dataGrid = sender as DataGrid;
            // SelectedIndex is -1 when no row is selected, and the view model turns that into no
            // selection.
            int currentSelectionIndex = dataGrid.SelectedIndex;
            SelectedEstimate = currentSelectionIndex.ToString();
            (this.DataContext as BOEMaxInt.ViewModel.SelectEstimateViewModel).SetCurrentSelectedItem(currentSelectionIndex);
        }

        private void Open_Button_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void Close_Button_Click(object sender, RoutedEventArgs e)
        {
            // Only this property is cleared; the view model keeps its current selection.
            this.SelectedEstimate = string.Empty;
            this.Close();
        }

        private void Open_MouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            Close();
        }
    }
}
