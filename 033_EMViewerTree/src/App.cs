using LaunchPadUtility;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows;

/// <summary>
/// Source file for the entry point of the application.
/// </summary>
namespace EMViewerTree
{
	/// <summary>
	/// The application class or the entry to the application.
	/// </summary>
	public class App : Application
	{
		public App ()
           : base()
        {
			// Handle the dispatcher unhandled exception event.
            DispatcherUnhandledException += OnDispatcherUnhandledException;
        }

		/// <summary>
		/// Marking the exception handled keeps the application running after the message box
		/// instead of terminating.
		/// </summary>
		private void OnDispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {
            // Show a message box and mark the event as being handled.
            MessageBox.Show(string.Format("An unhandled Exception occured: {0}", e.Exception.Message), 
							"Error", 
							MessageBoxButton.OK, 
							MessageBoxImage.Error);
            e.Handled = true;
        }

        /// <summary>
        /// Each branch shows a modal window and the application shuts down once it closes, so the
        /// process lives only as long as that window.
        /// </summary>
        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);

            List<string> behaviors = new List<string>(e.Args);

            // With no arguments the plain UI opens.
            if (behaviors.Count() == 0)
            {
                // If no arguments were passed, load the UI.
				EMVTreeR win = new EMVTreeR();
                win.ShowDialog();
            }
            else if (behaviors.Where(y => y == "commandline").Count() > 0)
            {
                // A command line was found. Proceed to process it.
                String TPCurFile = String.Empty;

                var results = behaviors.Where(x => x.Contains("tpmap"));
                if (results.Count() > 0)
                {
                    // Get the tpmap file
                    TPCurFile = results.First().ToString();
                }
                else
                {
                    // 'commandline' argument was used but the tpmap file location was not given.
                    // Show error and terminate.
                    MessageBox.Show("TrueMapper was launched with the 'commandline' argument but without a *.tpmap file argument");
                    // Shut down before returning, since no window will be opened.
                    this.Shutdown();
                    return;
                }

                // Load EMVTreeR using the commandline behavior and supply it wwith a 
                // dummy External Product.
                LaunchInfo launchInfo = 
                    new LaunchInfo(LaunchInfo.LaunchMode.CommandLine, TPCurFile);
                // The name "commandline" tells the window it was started in command-line mode,
                // with no real external product.
                launchInfo.CurExternalProduct.Name = "commandline";
                EMVTreeR win = new EMVTreeR(launchInfo);
                win.DialogShown = true;
                win.ShowDialog();
            }
            else
            {
                // Find the tpqdv file argument.
                var results = behaviors.Where(x => x.Contains("tpqdv"));
                if (results.Count() > 0)
                {
                    // String found.
                    String QDVCurFile = results.First().ToString();
                    MessageBox.Show(QDVCurFile);
                    EMVTreeR win = new EMVTreeR(
                        new LaunchInfo(LaunchInfo.LaunchMode.MSPIntegration, QDVCurFile));
                    win.DialogShown = true;
                    win.ShowDialog();
                }
                else
                {
                    // Find the tpmap file argument.
                    results = behaviors.Where(x => x.Contains("tpmap"));
                    // When no argument matches, no window opens and the application just shuts
                    // down.
                    if (results.Count() > 0)
                    {
                        // String found.
                        String TPCurFile = results.First().ToString();

                        // The factory picks the launch mode from the tpmap file itself.
                        EMVTreeR win = new EMVTreeR(
                            GenXmlHandlerFactory.GetLoadTypeAndFile(TPCurFile));
                        win.DialogShown = true;
                        win.ShowDialog();

                    }
                }
            }

            this.Shutdown();        
        }

        /// <summary>
        /// WPF requires a single-threaded apartment on the UI thread.
        /// </summary>
        [STAThread]
        public static void Main()
        {
            SplashScreen splash = new SplashScreen("images/splash_256.bmp");
            // The splash screen closes on its own once the first window appears.
            splash.Show(true);
            App openApp = new App();
            openApp.Run();
        }
    }
}
