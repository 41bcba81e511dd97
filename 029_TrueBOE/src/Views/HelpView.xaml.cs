using System;
using System.Windows;

namespace TrueBOE.Views
{
    public partial class HelpView : Window
    {
        private bool _closeWindow;
        public bool CloseWindow { get { return _closeWindow; } set { _closeWindow = value; } }

        public HelpView(string url)
        {
            _closeWindow = false;
            InitializeComponent();
            // The constructor navigates at once; an empty or null url leaves the browser blank.
            Navigate(url);
        }

        private void Navigate(string url)
        {
            if (string.IsNullOrEmpty(url))
            {
                return;
            }

            // A relative or malformed url throws a UriFormatException here.
            Uri uri = new Uri(url, UriKind.Absolute);
            HelpWeb.Navigate(uri);
        }

        private void HelpWeb_Navigated(object sender, System.Windows.Navigation.NavigationEventArgs e)
        {
            // The WebBrowser control exposes no public way to suppress script error pop-ups, so
            // the inner ActiveX object is reached through a non-public property and set to silent.
            // This runs after every navigation.
            dynamic activeX = this.HelpWeb.GetType().InvokeMember("ActiveXInstance",
                System.Reflection.BindingFlags.GetProperty |
                System.Reflection.BindingFlags.Instance |
                System.Reflection.BindingFlags.NonPublic,
                null, this.HelpWeb, new object[] { });
            activeX.Silent = true;
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            //This is done to hide the help window without closing it. If set to close
            //the next time help is started the first page in the queue is shown.

            if (!_closeWindow)
            {
                e.Cancel = true;
                Visibility = Visibility.Hidden;
            }
        }
    }
}
