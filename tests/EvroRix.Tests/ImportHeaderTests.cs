using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using EvroRix;
using SpreadsheetGear;
using SpreadsheetGear.Windows.Forms;
using Xunit;

namespace EvroRix.Tests
{
    public class ImportHeaderTests
    {
        /// <summary>
        /// Imports one part that fails validation, so the validation form stays open, and types a new header
        /// over the one whose property is named first in <paramref name="entry"/>.
        /// </summary>
        private static IRange EditHeader(object[] headers, object[] values, string entry)
        {
            JobTests.ImportParts();
            ApplicationSpace.Workspace.CloseProject(GlobalDefinitions.MessageBoxActionEnum.SaveAndCloseProject);
            ApplicationSpace.EvroRixMessageBox.No();
            string file = JobTests.WriteWorkbook(TestEnvironment.NewFolder("header"), "parts.xlsx", new[] { headers, values });
            ApplicationSpace.Workspace.ImportExcel(GlobalDefinitions.OpenFileDialogActionEnum.ImportExcel);
            ApplicationSpace.EvroRixOpenFileDialog.FileName = file;
            ApplicationSpace.EvroRixOpenFileDialog.DialogResult = DialogResult.OK;

            ImportValidationForm form = ApplicationSpace.ImportValidationForm;
            WorkbookView view = form.GetWorkbookView();
            string name = entry.Substring(0, entry.IndexOf('(')).Trim();
            IRange header = Enumerable.Range(0, view.ActiveWorksheet.Cells.CurrentRegion.ColumnCount).Select(i => view.ActiveWorksheet.Cells[0, i]).First(cell => cell.Text.StartsWith(name));
            Assert.True(form.CellBeginEdit(header));
            var edit = new CellEndEditEventArgs(header, entry);
            form.GetType().GetMethod("workbookViewDataGrid_CellEndEdit", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { view, edit });
            return header;
        }

        [Fact]
        public void AnAttributeMayBecomeAnInput()
        {
            EditHeader(new object[] { "Name", "Weight (Mass; lbs; Attribute)", "Size (Number; ; Input)", "Definition Name" },
                new object[] { "Part A", 10.0, "big", "Hardware Component" }, "Weight (Mass; lbs; Input)");

            Assert.DoesNotContain(ApplicationSpace.ImportValidationForm.GetValidationDataGridView().Rows.Cast<DataGridViewRow>(),
                row => row.Cells.Cast<DataGridViewCell>().Any(cell => Convert.ToString(cell.Value).StartsWith("Same columns")));
            ApplicationSpace.ImportValidationForm.kryptonButtonCancel_Click(null, null);
        }

        [Fact]
        public void EditedCurrencyHeaderTakesTheSymbolOfItsCountry()
        {
            // The user gives the cost column the United Kingdom and leaves the dollar sign.
            IRange header = EditHeader(new object[] { "Name", "Cost (Currency; $,USA,2020; Metric)", "Weight (Mass; stone; Input)" },
                new object[] { "Part A", 1000.0, 10.0 }, "Cost (Currency; $,GBR,2020; Metric)");

            Assert.Equal("Cost (Currency; £,GBR,2020; Metric)", header.Text);
            ApplicationSpace.ImportValidationForm.kryptonButtonCancel_Click(null, null);
        }
    }
}
