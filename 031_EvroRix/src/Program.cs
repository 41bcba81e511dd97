/*
 * Starts the application through the splash screen, or directly when launched with exactly one
 * argument beginning with "-p ". The direct path initializes an EvroRix-owned ApplicationSpace and
 * runs its main form.
 */
using System;
using System.Windows.Forms;

namespace EvroRix {
    static class Program {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main(string[] args) {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            bool withSplash = true;
            if (args.Length == 1 && args[0].StartsWith("-p "))
            {
                withSplash = false;
            }

            if(withSplash)
            {
                Application.Run(new SplashScreen(args));
            }
            else
            {
                var appSpace = new ApplicationSpace(GlobalDefinitions.ApplicationOwner.EvroRix);
                // A failed Initialize ends startup before any message loop starts.
                if(!appSpace.Initialize(args))
                {
                    Application.Exit();
                    return;
                }
                Application.Run(appSpace.GetMainForm());
            }
        }
    }
}
