using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using LaunchPadUtility;
using Xunit;

namespace LaunchPadUtility.Tests
{
    /// <summary>Workbooks are made here through ExcelHandler.CreateExcelFile, as AceitInt (003) makes them.</summary>
    public class ExcelTests
    {
        const string G1 = "11111111-1111-1111-1111-111111111111", G2 = "22222222-2222-2222-2222-222222222222";

        static string QdvWorkbook(params List<string>[] rows)
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xlsx");
            var all = new List<List<string>> { ExcelHandler.GetHeaders(), ExcelHandler.GetEmptyRow() };
            all.AddRange(rows);
            new ExcelHandler().CreateExcelFile(all, file);
            return file;
        }

        static List<string> Row(string item, string name, string id, string value = "0")
        {
            return new List<string> { item, name, id, value, value, value, value };
        }

        static DataTable Table(params string[] columns)
        {
            var dt = new DataTable();
            foreach (string c in columns)
                dt.Columns.Add(c, typeof(double));
            return dt;
        }

        [Fact]
        public void GetWBSFromQDV_ReadsItemDescriptionAndId_BelowTheRoot()
        {
            string file = QdvWorkbook(Row("1", " Site ", G1), Row("1.1", "Pour", G2.ToUpper()));
            SortedDictionary<int, List<string>> wbs = new ExcelAccess().GetWBSFromQDV(file);
            Assert.Equal(new[] { "", "WBS", Guid.Empty.ToString() }, wbs[0]);
            Assert.Equal(new[] { "1", "Site", G1 }, wbs[1]);
            Assert.Equal(new[] { "1.1", "Pour", G2 }, wbs[2]);
        }

        [Fact]
        public void GetWBSFromQDV_RefusesMissingFilesSheetsAndIds()
        {
            var excel = new ExcelAccess();
            Assert.Equal("WBS file does not exist", Assert.Throws<Exception>(() => excel.GetWBSFromQDV("/nowhere/x.xlsx")).Message);

            string other = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xlsx");
            excel.PlayWithExcel(new SortedDictionary<string, DataTable> { { "Hours", Table("A") } }, other);
            Assert.Equal("QDV provided Excel file did not contain expected worksheet", Assert.Throws<Exception>(() => excel.GetWBSFromQDV(other)).Message);

            string noId = QdvWorkbook(Row("1", "Site", G1), Row("2", "Build", null));
            Assert.Contains("did not contain a valid ID", Assert.Throws<Exception>(() => excel.GetWBSFromQDV(noId)).Message);
        }

        [Fact]
        public void StoreDataInQDVExcel_WritesCostsByIdAndAddsFiscalYearColumns()
        {
            string file = QdvWorkbook(Row("1", "Site", G1), Row("2", "Build", G2, "9"));
            var data = new SortedDictionary<Guid, List<string>> { { new Guid(G1), new List<string> { "40", "200", "100", "300" } } };
            DataTable fiscal = Table("FY2024", "FY2025");
            fiscal.Rows.Add(0, 0);
            fiscal.Rows.Add(120, 180);
            fiscal.Rows.Add(1, 2);

            new ExcelAccess().StoreDataInQDVExcel(file, data, fiscal);

            List<WBSElement> rows = new ExcelHandler().DataFromExcelPostMapping(file);
            Assert.Equal(new[] { 40.0, 200, 100, 300 }, new[] { rows[0].LaborRequirement, rows[0].LaborCost, rows[0].NonLaborCost, rows[0].TotalCost });
            // An id with no data has its cells cleared.
            Assert.Equal(0, rows[1].TotalCost);
            Assert.Equal(new[] { "FY2024", "FY2025" }, rows[0].FYNames);
            Assert.Equal(new[] { 120.0, 180 }, rows[0].FYTotalCost);
            Assert.Equal(new[] { 1.0, 2 }, rows[1].FYTotalCost);
        }

        [Fact]
        public void PlayWithExcel_PutsTablesOnNewSheets_AndReplacesTheOutputSheet()
        {
            string file = QdvWorkbook(Row("1", "Site", G1));
            DataTable dt = Table("Id", "Cost");
            dt.Rows.Add(7, 70);
            var excel = new ExcelAccess();
            excel.PlayWithExcel(dt, file);
            SortedDictionary<int, List<string>> sheet = excel.GetWBS(file);
            Assert.Equal(new[] { "Id", "Cost", "", "" }, sheet[1]);
            Assert.Equal(new[] { "7", "70", "", "" }, sheet[2]);
            // The QDV sheet is still there beside the new one.
            Assert.Equal("Site", excel.GetWBSFromQDV(file)[1][1]);

            excel.PlayWithExcel(new List<DataTable> { dt, dt }, file);
            Assert.Equal(new[] { "7", "70", "", "" }, excel.GetWBS(file)[2]);

            // A sheet name that is no known format is refused, and the file is left as it was.
            byte[] before = File.ReadAllBytes(file);
            Assert.Equal("Invalid Excel format data type",
                Assert.Throws<Exception>(() => excel.PlayWithExcel(new SortedDictionary<string, DataTable> { { "Bogus", dt } }, file)).Message);
            Assert.Equal(before, File.ReadAllBytes(file));
        }

        [Fact]
        public void GetMappingData_RoundTripsRowsThroughThePackageAndTheMapper()
        {
            // The mapper (033, WPF) cannot run here; this stand-in on the PATH leaves the package as it is.
            string bin = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(bin);
            File.WriteAllText(Path.Combine(bin, "TrueMapper.exe"), "#!/bin/sh\nexit 0\n");
            System.Diagnostics.Process.Start("chmod", "+x " + Path.Combine(bin, "TrueMapper.exe")).WaitForExit();
            Environment.SetEnvironmentVariable("PATH", bin + ":" + Environment.GetEnvironmentVariable("PATH"));

            var data = new List<List<string>> { ExcelHandler.GetHeaders(), ExcelHandler.GetEmptyRow(), Row("1", "Site", G1, "5") };
            List<WBSElement> mapped = new ExcelHandler().GetMappingData(data);
            Assert.Equal("Site", mapped.Single().Name);
            Assert.Equal(new Guid(G1), mapped.Single().UniqueId);
            Assert.Equal(5, mapped.Single().TotalCost);
        }
    }
}
