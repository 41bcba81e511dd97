using System.Windows;
using TrueViewerViewModels;

namespace TrueViewerMain
{
    /// <summary>
    /// Shows the folders and files held in the index (DataContext: the DirectoryTreeViewModel root).
    /// </summary>
    public partial class FileDataInfo : Window
    {
        public FileDataInfo()
        {
            InitializeComponent();
        }

        private void Stats_Click(object sender, RoutedEventArgs e)
        {
            ((DirectoryTreeViewModel)DataContext).ShowFileStats();
        }

        private void OK_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
