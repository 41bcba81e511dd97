using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using TruePlannerHost;
using Xunit;

namespace GalvaNo.Tests
{
    /// <summary>The backstage as the client hosts it (examples/TruePlannerHost): each job ends in a message to the client's window.</summary>
    public class MasterControlTests
    {
        public MasterControlTests() { TestEnvironment.Setup(); }

        /// <summary>Runs the example host with these arguments and returns the messages it received.</summary>
        private static string[] Run(params string[] args)
        {
            var output = new StringWriter();
            var console = Console.Out;
            Console.SetOut(output);
            try { GalvaNoHost.Run(new[] { "-galvano" }.Concat(args).ToArray()); }
            finally { Console.SetOut(console); }
            return output.ToString().Split('\n').Where(line => line.StartsWith("DOTNETMESSAGE_")).Select(line => line.TrimEnd('\r')).ToArray();
        }

        [Fact]
        public void FileMenuItemsSendTheirMessages()
        {
            Assert.Equal(new[] { "DOTNETMESSAGE_SAVE ", "DOTNETMESSAGE_SHARING ", "DOTNETMESSAGE_OPTIONS " },
                Run("FileMasterControl", "IsOpened=1@@2@@IsSaved=1@@2@@IsFromDB=1", "SAVE", "SHARING", "OPTIONS"));
            // An unsaved project goes to the Save As page instead of the client.
            Assert.Empty(Run("FileMasterControl", "IsOpened=1", "SAVE"));
        }

        [Fact]
        public void EscapeCancelsOnlyWhenOpenedFromTheFileMenu()
        {
            Assert.Equal(new[] { "DOTNETMESSAGE_CANCEL " }, Run("FileMasterControl", "IsFromFileMenu=1", "Escape"));
            // Otherwise it goes back to the start screen, whose Escape then cancels as the start screen is turned off.
            using (var key = Registry.CurrentUser.OpenSubKey(TestEnvironment.TruePlannerKey, true))
            {
                Assert.Empty(Run("FileMasterControl", "", "Escape"));
                key.SetValue("ShowStartScreenFlag", false);
                try { Assert.Equal(new[] { "DOTNETMESSAGE_CANCEL " }, Run("StartMasterControl", "", "Escape")); }
                finally { key.DeleteValue("ShowStartScreenFlag"); }
            }
        }

        [Fact]
        public void OpenAndSaveAsPagesSendThePlaceChosen()
        {
            string folder = Path.GetDirectoryName(TestEnvironment.Project);
            Assert.Equal(new[] { "DOTNETMESSAGE_OPEN " + Globals.ConstructComputerPlaceString(TestEnvironment.Project),
                                 "DOTNETMESSAGE_OPEN Estimates DB", "DOTNETMESSAGE_SAVEAS " + folder },
                Run("FileMasterControl", "IsOpened=1", "Radar.tpprj", "Estimates DB", "SAVEAS", "Computer", folder));
        }

        [Fact]
        public void PinnedStartTemplateStartsANewProject()
        {
            string template = Path.Combine(TestEnvironment.Installed, "Satellite.tpprt");
            Assert.Equal(new[] { "DOTNETMESSAGE_NEW_FROMTEMPLATE " + template }, Run("StartMasterControl", "", "Budget Plan|pictureBoxPin", "Budget Plan"));
            using (var key = Registry.CurrentUser.OpenSubKey(TestEnvironment.TruePlannerKey))
                Assert.Equal("Satellite;", key.GetValue("PinnedTemplates"));
        }

        [Fact]
        public void StartTemplatesStepBackToTheFirst()
        {
            using (var host = new GalvaNoHost("StartMasterControl", ""))
            {
                Func<Control, IEnumerable<Control>> all = null;
                all = c => new[] { c }.Concat(c.Controls.Cast<Control>().SelectMany(all));
                StartControl start = all(host).OfType<StartControl>().First();
                var ordered = Globals.GetOrderedTemplateList(Globals.FeaturedTemplates);
                Assert.True(start.HasPreviousTemplate(ordered[1]));
                Assert.Same(ordered[0], start.GetPreviousTemplate(ordered[1]));
            }
        }

        [Fact]
        public void SearchedOnlineTemplateIsDownloadedWithItsSelectedTree()
        {
            Assert.Equal(new[] { "DOTNETMESSAGE_NEW_FROMTEMPLATE " + Path.Combine(TestEnvironment.Web, "Cloudy.tpprt") + " " + TPDotNetDll.Tests.TemplatePackage.CoTreeJson },
                Run("StartMasterControl", "", "Aircraft", "Cloud Plan", "Create"));
            Assert.True(File.Exists(Path.Combine(TestEnvironment.Web, "Cloudy.tpprt")));
        }
    }
}
