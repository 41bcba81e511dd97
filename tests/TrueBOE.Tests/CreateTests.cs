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
        public void CreateWritesTheWorkbookAndTheWordReport()
        {
            var f = new Fixture();
            f.DataEngine.OpenProject(Fixture.WriteProject("create.tpprj"));
            // As MainWindow's Create: the data is read again with the CER columns, then the report is written.
            f.Configuration.ReportPath = Fixture.Root + Path.DirectorySeparatorChar;
            f.Configuration.ReportName = "BOE";
            f.Configuration.CalculateCER = true;
            // The CERs the detailed settings chose: for the antenna its labor requirement against its weight.
            f.Configuration.UserConfiguration.WBSCERSelectionForCostObjects.Add(new WbsCERSelectionForCostObject
            {
                CERSelectionForCostObjects =
                {
                    new CERSelectionForCostObject { MappingItemId = "", CostObjectId = "2", CostObjectName = "Antenna", InputName = "Weight",
                        XAxisItemName = "Weight", XAxisItemShortName = "Weight", XAxisItemGroupShortName = NameDefinition.ShortGroupNameInputs,
                        YAxisItemName = "Labor Requirement", YAxisItemShortName = "Labor Requirement", YAxisItemGroupShortName = NameDefinition.ShortGroupNameMetrics },
                    new CERSelectionForCostObject { MappingItemId = "", CostObjectId = "3", CostObjectName = "Signal Software", InputName = "Size",
                        XAxisItemShortName = "Size", YAxisItemShortName = "Labor Requirement", YAxisItemGroupShortName = NameDefinition.ShortGroupNameMetrics }
                }
            });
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
                // The CER chart drawn by the chart control (018) from the trendline (028) fit.
                Assert.Contains(NameDefinition.CERChart, text);
                Assert.NotEmpty(doc.MainDocumentPart.ImageParts);
            }
        }
    }
}
