using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Microsoft.Office.Tools.Ribbon;
using TruePlanningXLAddin;
using Excel = Microsoft.Office.Interop.Excel;

namespace TruePlanningXLAddin.Tests
{
    /// <summary>
    /// Does Excel's part for the tests through examples/ExcelHost: one Excel with a workbook, the add-in
    /// created, its ribbon loaded and started; the user answers each dialog with its default button.
    /// The brain is one per process, so the tests share one host.
    /// </summary>
    public class OfficeHost
    {
        public static readonly OfficeHost Instance = new OfficeHost();

        public readonly Excel.Application Excel = new Excel.Application();
        public readonly ThisAddIn AddIn;
        public readonly RibbonBase[] Ribbons;
        public readonly TPXLApi Api;

        private OfficeHost()
        {
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\PRICE Systems\TruePlanning_16_4").Dispose();
            Excel.Workbooks.Add().SaveAs(Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xlsx"));
            AddIn = ExcelHost.Program.Load(Excel, out Ribbons);
            Api = (TPXLApi)AddIn.GetAutomationObject();
        }

        public RibbonButton Button(string name)
        {
            return ExcelHost.Program.Controls(Ribbons).OfType<RibbonButton>().Single(b => b.Name == name);
        }

        public void EditMode(bool editing)
        {
            var bar = Excel.CommandBars["Worksheet Menu Bar"];
            bar.Controls.Clear();
            if (editing) bar.Controls.Add(new CommandBarControl { Type = 1, Id = 18, Enabled = false });
        }

        public Excel.Worksheet Sheet(string name, params object[] firstRow)
        {
            Excel.Worksheet sheet = Excel.ActiveWorkbook.Worksheets.Add();
            sheet.Name = name;
            for (int c = 0; c < firstRow.Length; c++) sheet.Cells[1, c + 1].Value2 = firstRow[c];
            return sheet;
        }

        /// <summary>Runs the action; each dialog it shows is read ("Form: texts") and closed with its default button.</summary>
        public static List<string> Dialogs(Action action)
        {
            var seen = new List<string>();
            var answered = new HashSet<Form>();
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Visible && answered.Add(f)).ToList())
                    {
                        seen.Add(form.GetType().Name + ": " + string.Join(" | ", ExcelHost.Program.Texts(form)));
                        ExcelHost.Program.PressDefault(form);
                    }
                };
                timer.Start();
                action();
            }
            return seen;
        }
    }
}
