using System;
using System.Diagnostics;
using System.IO;
using EMViewerLib.Domain;
using LaunchPadUtility;
using WeldeMex.Aceit.AceEngine;
using Xunit;

namespace AceitInt.Tests
{
    public partial class JobTests
    {
        [Fact]
        public void MappingToolImportsTheEstimateWbs_ThenExportsItsCostsIntoTheEstimate()
        {
            NewEstimateAndMap("", out string estimate);
            // The mapping tool, in this folder, starts Aceit\AceitInt.exe from its own folder: here Aceit is this one.
            Process.Start(new ProcessStartInfo("ln", "-sfn . Aceit") { WorkingDirectory = AppPath, UseShellExecute = false }).WaitForExit();
            TPProject p = MappingTool.Start(AppPath);

            // Import WBS from ACEIT and Export to ACEIT, as their commands run behind the menu gate.
            var aceit = new ExternalProduct { DefaultName = "Sample", ExePath = "Aceit\\AceitInt.exe", Extension = "acem", Name = "Aceit" };
            string imported = p.ProcessExternalFile(aceit, estimate);
            p.FillPBSAssignmentsAndWbsFromFile(imported);
            Assert.Equal("1.2 Engine", p.GetWBSItemFullName("1.2"));
            p.RecordDrop(new Guid("00000000-0000-0000-0000-0000000000c1"), p.GetWBSElement("1.2").UniqueId, 100, 100, false, 0);

            string export = p.CreateTempTPMapFile();
            p.SetLaunchInfo(new LaunchInfo(LaunchInfo.LaunchMode.ExternalProductSave, export, estimate, aceit));
            p.StoreFullXml(export);
            p.PackageExternalFile(aceit, export);

            var session = new Session();
            session.Open(estimate);
            ColumnCollection columns = session.Estimate.Columns;
            Assert.Equal("BY", session.Estimate[3].GetAttribute(columns.GetColumnID("Phasing Method")));
            Assert.Equal("1000", session.Estimate[3].GetAttribute(columns.GetColumnID("Equation / Throughput")));
            session.Close();
        }
    }
}
