using System.Collections.Generic;
using System.IO;
using System.Linq;
using EMViewerLib.Domain;
using LaunchPadUtility;
using Xunit;

namespace QDVInt.Tests
{
    public partial class QDVHandlerTests
    {
        [Fact]
        public void MappingToolImportsTheQdvWbs_ThenExportsItsCostsBackIntoThePackage()
        {
            string tpqdv = MakeTpqdv("Pour");
            // The mapping tool, in this folder beside QDVInt.exe.
            TPProject p = MappingTool.Start(AppPath);
            // The product the mapping tool lists for QDV, and Import WBS from QDV's steps behind its menu gate.
            var qdv = new ExternalProduct { Name = "TPQDV", DefaultName = "Output", ExePath = "QDVInt.exe", Extension = "tpqdv" };
            string map = p.ProcessExternalFile(qdv, tpqdv);
            p.SetLaunchInfo(new LaunchInfo(LaunchInfo.LaunchMode.PatternDialogLaunch, map, tpqdv, qdv));
            p.FillPBSAssignmentsAndWbsFromFile(map);
            Assert.Equal("1.1 Pour", p.GetWBSItemFullName("1.1"));

            p.RecordDrop(new System.Guid("00000000-0000-0000-0000-0000000000c1"), new System.Guid(Ids[1]), 100, 100, false, 0);
            p.SaveToExternalProduct();

            List<string> entries;
            List<WBSElement> rows = ReadWorkbook(tpqdv, out entries);
            Assert.Contains(Path.GetFileName(map), entries);
            Assert.Equal(new double[] { 1000, 1000, 0 }, rows.Select(r => r.TotalCost));
        }
    }
}
