using Microsoft.Extensions.Configuration;
using Serilog;
using System;
using System.Windows;

namespace TrueBOE
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// Runs from the Exit event, which fires before the OnExit override's own Serilog calls, so
        /// user settings are saved before the log is flushed.
        /// </summary>
        void Application_Exit(object sender, ExitEventArgs e)
        {
            // Save the data set in the Settings to File.
            TrueBOE.Properties.Settings.Default.Save();
        }

        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);

            // Load appsettings.json
            var configuration = new Microsoft.Extensions.Configuration.ConfigurationBuilder()
                .AddJsonFile("appsettings.json")
                .Build();

            // Create Serilog Log File with time stamp (appsettings.json contains {Timestamp} attribute which is replaced with the actual time stamp).
            var timeStamp = DateTime.Now.ToString("yyyy-MM-dd-HH-mm-ss");
            // Only the first WriteTo sink's path is rewritten; the indexer returns null if that
            // key is absent, so Replace would throw here.
            var logPath = configuration["Serilog:WriteTo:0:Args:path"].Replace("{Timestamp}", timeStamp);
            // Writing the path back before ReadFrom.Configuration makes Serilog open the file
            // under the time-stamped name.
            configuration["Serilog:WriteTo:0:Args:path"] = logPath;

            // Initialize Serilog
            Log.Logger = new LoggerConfiguration()
                .ReadFrom.Configuration(configuration)
                .CreateLogger();

            Log.Information("TrueBOE application is starting up.");

            // A licence failure is logged as fatal but startup continues and the main window still
            // opens.
            try
            {
                TrueBOE.Model.Global.LoadLicense();
            }
            catch (Exception ex)
            {
                Log.Fatal(ex, "TrueBOE application encountered an error during starting up.");
            }
        }

        protected override void OnExit(ExitEventArgs e)
        {
            Log.Information("TrueBOE application is shutting down.");
            // Must come before base.OnExit so shutdown messages reach the file.
            Log.CloseAndFlush(); // Ensure all logs are flushed
            base.OnExit(e);
        }

        // Đây là điểm đầu vào để khởi chạy WPF
        [STAThread]
        public static void Main()
        {
            SplashScreen splashScreen = new SplashScreen("images/splash_256.bmp");
            // With autoClose true the splash closes itself once the application has finished
            // loading.
            splashScreen.Show(true);

            App app = new App();
            app.InitializeComponent();
            app.Run();
        }
    }
}
