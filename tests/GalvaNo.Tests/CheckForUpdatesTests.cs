using System.IO;
using Microsoft.Win32;
using Xunit;

namespace GalvaNo.Tests
{
    public class CheckForUpdatesTests
    {
        public CheckForUpdatesTests()
        {
            TestEnvironment.Setup();
            Globals.Initialize();
        }

        private static string Check(params string[] lines)
        {
            File.WriteAllLines(Path.Combine(TestEnvironment.Bucket, "UpdateAndReleaseInfo.txt"), lines);
            return new CheckForUpdatesEngine(Globals.CloudDrive).GetVersionUpdateMessages("TruePlanning", "16,4,0,0", true);
        }

        [Fact]
        public void ReleaseInfoFromTheCloudGivesTheLatestUpdateAndRelease()
        {
            string html = Check("16,4,1,0;64;Update;2026-11-02;x;TruePlanning", "16,4,2,0;64;Update;2026-11-20;x;TruePlanning",
                "16,4,3,0;32;Update;2026-11-20;x;TruePlanning", "17,0,0,0;64;Full Build;2026-12-01;x;TruePlanning");
            Assert.Contains("New Update: ", html);
            Assert.Contains("<td>16,4,2,0</td>", html);
            Assert.DoesNotContain("16,4,1,0", html);
            Assert.DoesNotContain("16,4,3,0", html);
            Assert.Contains("New Release: ", html);
            Assert.Contains("<td>17,0,0,0</td>", html);
            Assert.Contains("<a href = \"http://support.vendor.example/support/home\">", html);
            Assert.Contains("<a href = \"https://www.vendor.example/contact/\">", html);
        }

        [Fact]
        public void BadReleaseInfoIsReportedLineByLine()
        {
            string html = Check("16,4,1,0;64;Update;2026-11-02;x;TruePlanning", "x;16;Beta;someday;x;TruePlanning", "16.4.1.0;64");
            Assert.Contains("Invalid update information:", html);
            Assert.Contains("Invalid version number.", html);
            Assert.Contains("Invalid bit.", html);
            Assert.Contains("Invalid release info.", html);
            Assert.Contains("Invalid release date.", html);
            Assert.Contains("Missing update information.", html);
        }

        [Fact]
        public void NoConnectionMeansUpToDate()
        {
            using (var key = Registry.CurrentUser.OpenSubKey(TestEnvironment.TruePlannerKey, true))
            {
                key.SetValue("InternetCheckUrl", "http://127.0.0.1:1/");
                try { Assert.Contains("Your application is up to date.", Check("17,0,0,0;64;Full Build;2026-12-01;x;TruePlanning")); }
                finally { key.SetValue("InternetCheckUrl", TestEnvironment.InternetUrl); }
            }
        }
    }
}
