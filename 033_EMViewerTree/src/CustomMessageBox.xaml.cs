using System.Windows;

namespace EMViewerTree
{
    /// <summary>
    /// A message box with a link that opens the log folder; the link is shown only while logging
    /// is on, since only then is there a log to open.
    /// </summary>
    public partial class CustomMessageBox : Window
    {
        private string myPath;

        public CustomMessageBox(string title, string message, string path, bool log)
        {
            InitializeComponent();
            Title = title;
            tbMessage.Text = message;
            myPath = path;
            runPath.Text = path;
            tbLink.Visibility = log ? Visibility.Visible : Visibility.Collapsed;
        }

        private void lnkPath_Click(object sender, RoutedEventArgs e)
        {
            TPDotNetDll.Utility.RunShell(string.Empty, myPath, false, false, string.Empty);
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
