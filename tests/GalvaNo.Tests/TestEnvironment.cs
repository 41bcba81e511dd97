using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using TPDotNetDll.Tests;
using Xunit;

// The control keeps process-wide state (Globals, registry, cloud drive), so tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GalvaNo.Tests
{
    /// <summary>
    /// What the client's installation and the cloud provide: the TruePlanning_16_4 keys under HKCU (Mono keeps them under
    /// the user's home), template folders, a recent project, a database connection, the local S3 replacement holding the
    /// online templates and the release information, and a local stand-in for the public host of the internet check.
    /// </summary>
    internal static class TestEnvironment
    {
        public const string ClientKey = @"Software\PRICE Systems\TruePlanning_16_4";
        public const string TruePlannerKey = ClientKey + @"\Client\TruePlanner";
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "GalvaNo.Tests");
        public static readonly string Installed = Path.Combine(Root, "installed", "1033", "Templates");
        public static readonly string Personal = Path.Combine(Root, "personal");
        public static readonly string Web = Path.Combine(Root, "web");
        public static readonly string Bucket = Path.Combine(Root, "s3", "ustemplates");
        public static readonly string Project = Path.Combine(Root, "work", "Radar.tpprj");
        public static string InternetUrl;
        private static bool _started;

        public static void Setup()
        {
            if (_started) return;
            _started = true;
            if (Directory.Exists(Root)) Directory.Delete(Root, true);
            foreach (var folder in new[] { Installed, Personal, Web, Bucket, Path.GetDirectoryName(Project) }) Directory.CreateDirectory(folder);
            File.WriteAllText(Project, "");
            TemplatePackage.Write(Installed, "Satellite");
            TemplatePackage.Write(Bucket, "Cloudy");
            File.WriteAllText(Path.Combine(Bucket, "templatesIndexFile.xml"), "<Templates><Template><Name>Cloudy</Name><Version>2</Version>"
                + "<AppVersion>16.4.0.0</AppVersion><Title>Cloud Plan</Title><Category>Aircraft</Category><Keywords>wing</Keywords>"
                + "<ProjectCOTree>" + TemplatePackage.CoTreeJson + "</ProjectCOTree></Template></Templates>");

            Registry.CurrentUser.DeleteSubKeyTree(ClientKey, false);
            using (var key = Registry.CurrentUser.CreateSubKey(ClientKey))
            {
                key.SetValue("AppDataPath", Root);
                key.SetValue("TempPath", Root);
                key.SetValue("InstallDir", Path.Combine(Root, "installed"));
            }
            using (var key = Registry.CurrentUser.CreateSubKey(TruePlannerKey))
            {
                key.SetValue("UserTemplatesPath", Personal);
                key.SetValue("WebTemplatesPath", Web);
                key.SetValue("InternetCheckUrl", InternetUrl = "http://127.0.0.1:" + StartInternet() + "/");
            }
            using (var key = Registry.CurrentUser.CreateSubKey(TruePlannerKey + @"\Workspace\MRU_List\Recent_Projects"))
                key.SetValue("File1", Globals.ConstructComputerPlaceString(Project));
            using (var key = Registry.CurrentUser.CreateSubKey(ClientKey + @"\Connections\c1"))
                key.SetValue("ConnectionName", "Estimates DB");

            var s3 = new LocalS3.LocalS3Server(Path.Combine(Root, "s3"), FreePort());
            s3.Start();
            Environment.SetEnvironmentVariable("AWS_ENDPOINT_URL_S3", s3.Url.TrimEnd('/'));
        }

        /// <summary>Answers every GET with 200, as the public host of the internet check does.</summary>
        private static int StartInternet()
        {
            int port = FreePort();
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(() => { while (true) listener.GetContext().Response.Close(); }) { IsBackground = true }.Start();
            return port;
        }

        private static int FreePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        /// <summary>Lets the window handle its messages until the condition holds or the time passes.</summary>
        public static void PumpUntil(Func<bool> done, int milliseconds = 10000)
        {
            var watch = Stopwatch.StartNew();
            while (!done() && watch.ElapsedMilliseconds < milliseconds)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }
    }
}
