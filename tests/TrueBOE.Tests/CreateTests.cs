using System.Data;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml.Packaging;
using SpreadsheetGear;
using TrueBOE.Model;
using Xunit;

namespace TrueBOE.Tests
{
    public class CreateTests
    {
        [Fact]
        public void CreateWritesTheWorkbookAndTheWordReportWithTheProjectsCERs()
        {
            var f = new Fixture();
            f.Open(Fixture.WriteProject("create.tpprj"), true);
            // The Global Settings table: one CER per definition, as its input with the axes' full names.
            var user = f.Configuration.UserConfiguration;
            var types = user.CERSelectionsForCostObjectTypes.Single(x => x.MappingName == "Contract WBS").CERSelectionForCostObjectTypes;
            Assert.Equal(new[] { "Hardware Component Weight Inputs:Weight Metrics:Labor Requirement", "Software Component Size Inputs:Size Metrics:Labor Requirement" },
                types.Select(t => t.CostObjectDefinitionName + " " + t.InputName + " " + CommonUtilities.GetItemFullName(t.XAxisItemGroupName, t.XAxisItemName)
                    + " " + CommonUtilities.GetItemFullName(t.YAxisItemGroupName, t.YAxisItemName)));
            // The Detailed Settings table: under each mapping item the CER of its cost object.
            var selections = user.WBSCERSelectionForCostObjects.Single(x => x.MappingName == "Contract WBS").CERSelectionForCostObjects;
            var mappingItems = DataEngine.GetMappingReportTable(false, f.DataSource, f.Configuration).AsEnumerable().Select(r => r[NameDefinition.MappingItemID].ToString());
            Assert.Equal(new[] { "Antenna Weight", "Signal Software Size" },
                mappingItems.SelectMany(id => selections.Where(c => c.MappingItemId == id)).Select(c => c.CostObjectName + " " + c.InputName));

            // Opened again with no mapping chosen; as MainWindow's Create: the data is read again with the CER
            // columns, then the report is written.
            f.Open(Path.Combine(Fixture.Root, "create.tpprj"), false);
            f.Configuration.ReportPath = Fixture.Root + Path.DirectorySeparatorChar;
            f.Configuration.ReportName = "BOE";
            f.Configuration.CalculateCER = true;
            f.Configuration.CreateMainDataColumnToDataTypeDict();
            f.DataEngine.UpdateOperationName(true);
            int steps = ReportEngine.GetDataTotalSteps();
            f.DataEngine.FillData(f.DataEngine.GetData(1, steps), steps);
            f.ReportEngine.CreateReport(1, ReportEngine.GetCreateReportTotalSteps(f.Configuration));

            IWorkbook workbook = Factory.GetWorkbook(Path.Combine(Fixture.Root, "BOE.xlsx"));
            Assert.NotNull(workbook.Worksheets[NameDefinition.WorksheetMainData]);
            using (var doc = WordprocessingDocument.Open(Path.Combine(Fixture.Root, "BOE.docx"), false))
            {
                string text = doc.MainDocumentPart.Document.Body.InnerText;
                Assert.Contains("Antenna", text);
                // The CER charts drawn by the chart control (018) from the trendline (028) fits.
                Assert.Contains(NameDefinition.CERChart, text);
                Assert.Equal(2, doc.MainDocumentPart.ImageParts.Count());
            }
        }
    }
}
