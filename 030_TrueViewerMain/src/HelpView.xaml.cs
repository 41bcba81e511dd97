/*
 * Shows help pages in an embedded browser. Closing only hides the window unless CloseWindow has
 * been set to true, so one instance can be shown again. After each navigation, the underlying
 * ActiveX browser is switched to silent mode through reflection, which stops it from showing
 * script error dialogs.
 */
using System;
using System.Windows;
using System.ComponentModel;

namespace TrueViewerMain {
    /// <summary>
    /// Interaction logic for HelpView.xaml
    /// </summary>
    public partial class HelpView : Window {
        private bool _closeWindow;

        public bool CloseWindow {
            get {
                return _closeWindow;
            }
            set {
                this._closeWindow = value;
            }
        }

        public HelpView (string url)
        {
            this._closeWindow = false;
            InitializeComponent ();
            Navigate (url);
        }

        private void Navigate (string url)
        {
            if (String.IsNullOrEmpty(url)) {
                return;
            }

            // A null or empty url leaves the browser blank; any other url must be absolute, such
            // as a file or http address, or the Uri constructor throws.
            Uri uri = new Uri (url, System.UriKind.Absolute);
            HelpWeb.Navigate (uri);
        }

        private void HelpWeb_Navigated (Object sender, System.Windows.Navigation.NavigationEventArgs e)
        {
            // Get the underlying WebBrowser.
            dynamic activeX = HelpWeb.GetType ().InvokeMember ("ActiveXInstance",
					System.Reflection.BindingFlags.NonPublic |
					System.Reflection.BindingFlags.GetProperty |
					System.Reflection.BindingFlags.Instance,
					null, HelpWeb, new object[] {});

            activeX.Silent = true;
        }

        private void Window_Closing (Object sender, CancelEventArgs e)
        {
            if (!this._closeWindow) {
                e.Cancel = true;
                this.Visibility = System.Windows.Visibility.Hidden;
            }
        }
    }
}
