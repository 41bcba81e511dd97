/*
 * Help window that hides itself on close unless CloseWindow is true, so the same instance can be
 * shown again. After each navigation it puts the browser's underlying ActiveX control into silent
 * mode, which suppresses script error dialogs.
 */
using System.Windows;
using System.Windows.Controls;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for HelpWindow.xaml
    /// </summary>
    public partial class HelpWindow : Window
    {
        private bool _closeWindow;
        public bool CloseWindow
        {
            get { return _closeWindow; }
            set { _closeWindow = value; }
        }
        public HelpWindow()
        {
            this._closeWindow = false;
            InitializeComponent();
        }

        private void webBrowser1_Navigated(object sender, System.Windows.Navigation.NavigationEventArgs e)
        {
            // ActiveXInstance is non-public, so it is read through reflection; dynamic lets Silent
            // be set without a COM type reference.
            dynamic activeX = this.webBrowser1.GetType().InvokeMember("ActiveXInstance",
                System.Reflection.BindingFlags.GetProperty |
                System.Reflection.BindingFlags.Instance |
                System.Reflection.BindingFlags.NonPublic,
                null, this.webBrowser1, new object[] { });
            activeX.Silent = true;
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // To close the window for real, set CloseWindow to true before calling Close.
            if (this._closeWindow == false)
            {
                e.Cancel = true;
                this.Visibility = Visibility.Hidden;
            }
        }
    }
}
