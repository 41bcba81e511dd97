using System.Data;
using System.Windows;

namespace TrueViewerMain
{
    /// <summary>
    /// Shows the count of indexed files per version and extension.
    /// </summary>
    public partial class FileStats : Window
    {
        public FileStats()
        {
            InitializeComponent();
        }

        public void SetGridDataContext(DataTable dt)
        {
            statsGrid.DataContext = dt.DefaultView;
        }

        private void OK_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
