using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using Microsoft.Win32;
using TPDotNetDll;
using Xunit;

// The library keeps process-wide state (registry key, cloud drive, S3 configs), so tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace TPDotNetDll.Tests
{
    /// <summary>
    /// What the installer and the cloud would provide: the per-version client key under HKCU (Mono keeps it
    /// under the user's home), an AppData folder, and the local S3 replacement serving a bucket folder.
    /// </summary>
    internal static class TestEnvironment
    {
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "TPDotNetDll.Tests");
        public static readonly string AppData = Path.Combine(Root, "AppData");
        public static readonly string S3Root = Path.Combine(Root, "s3");
        public static readonly string Bucket = Path.Combine(S3Root, "ustemplates");
        private static LocalS3.LocalS3Server _s3;

        public static string ClientKeyPath
        {
            get { return @"Software\PRICE Systems\TruePlanning_16_4"; }
        }

        /// <summary>Writes the client key with the given values (a null value is left out), and the installation's data folder.</summary>
        public static void SetClientKey(string countryCode = "2052", string installDir = "/opt/tp", string helpDir = "/opt/tp/help")
        {
            Directory.CreateDirectory(Path.Combine(AppData, "TruePlanning_16_4"));
            Registry.CurrentUser.DeleteSubKeyTree(ClientKeyPath, false);
            using (var key = Registry.CurrentUser.CreateSubKey(ClientKeyPath))
            {
                key.SetValue("AppDataPath", AppData);
                if (countryCode != null) key.SetValue("CountryCode", countryCode);
                if (installDir != null) key.SetValue("InstallDir", installDir);
                if (helpDir != null) key.SetValue("HelpDir", helpDir);
            }
        }

        /// <summary>Starts the local S3 replacement once, on a free port, and points the S3 client at it.</summary>
        public static void StartS3()
        {
            Directory.CreateDirectory(Bucket);
            if (_s3 != null) return;
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            _s3 = new LocalS3.LocalS3Server(S3Root, port);
            _s3.Start();
            Environment.SetEnvironmentVariable("AWS_ENDPOINT_URL_S3", _s3.Url.TrimEnd('/'));
        }

        public static string NewFolder(string name)
        {
            string folder = Path.Combine(Root, name);
            if (Directory.Exists(folder)) Directory.Delete(folder, true);
            Directory.CreateDirectory(folder);
            return folder;
        }
    }
}
