/*
 * Main shows a splash image that closes itself once the application has loaded, then runs the
 * application. Startup opens a main window modally and passes the command-line argument through
 * when exactly one is given. Exceptions that reach the dispatcher are shown in a message box and
 * marked handled, so the application keeps running.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Threading;
using System.Text;



namespace TrueViewerMain
{
    ///<summary>
    ///Interaction logic for App.xaml
    ///</summary>
    public class App : Application
    {
        public App()
        {
            this.DispatcherUnhandledException += OnDispatcherUnhandledException;
        }

        private void OnDispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
        {
            MessageBox.Show(string.Format("An unhandled Exception occured: {0}", e.Exception.Message), "Error", 
              MessageBoxButton.OK, MessageBoxImage.Error);
            // Without this, WPF would end the process after the message box closes.
            e.Handled = true;
        }

        protected override void OnStartup(StartupEventArgs e)
        {
          base.OnStartup(e);
          List<String> args = e.Args.ToList();
          if (args.Count() == 0) {
            var mainWindow = new MainWindow();
            mainWindow.ShowDialog();
          } else if (args.Count() == 1) {
            var mainWindow = new MainWindow(args[0].ToString());
            mainWindow.ShowDialog();
          } else {
            StringBuilder sb = new StringBuilder();
            sb.Append("TrueViewer was called with more arguments than it currently spports: ");
            foreach (var arg in args) {
              sb.Append(" : ");
              sb.Append(arg);
            }

            MessageBox.Show(sb.ToString());
            var mainWindow = new MainWindow();
            mainWindow.ShowDialog();
          }
        }

        [STAThread]
        public static void Main()
        {
          SplashScreen splash = new SplashScreen("images/splash_256.bmp");
          splash.Show(true);

          var application = new App();
          application.Run();
        }
    }
}
