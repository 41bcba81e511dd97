using System.IO;
using EMViewerLib.Domain;
using Xunit;

namespace EMViewerLib.Tests
{
    public partial class MapFileTests
    {
        [Fact]
        public void ExportToBelroTixStartsItsIntegratorWithTheExportMap()
        {
            // The integrator is a separate program: a script in its place keeps the map it is handed.
            string kept = Path.Combine(Path.GetTempPath(), "belrotix-" + System.Guid.NewGuid() + ".tpmap");
            string tool = Path.Combine(Dir, "PP", "BelroTixInt_9_2_106.exe");
            Directory.CreateDirectory(Path.GetDirectoryName(tool));
            File.WriteAllText(tool, "#!/bin/sh\ncp \"$1\" " + kept + "\n");
            System.Diagnostics.Process.Start("chmod", "+x \"" + tool + "\"").WaitForExit();

            TPProject p = Open(Path.Combine(Dir, "Data", "Sample.tpmap"));
            p.ExportBelroTix(Path.Combine(Path.GetTempPath(), "export.csv"));

            string map = File.ReadAllText(kept);
            Assert.Contains("ExportToBelroTix", map);
            Assert.Contains("Design", map);
            File.Delete(kept);
        }
    }
}
