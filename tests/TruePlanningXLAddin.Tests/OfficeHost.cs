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
    /// Does Excel's part for the tests, as examples/ExcelHost does: one Excel with a workbook, the add-in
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
            AddIn = new ThisAddIn(new Microsoft.Office.Tools.Excel.ApplicationFactory(), Excel);
            Ribbons = AddIn.GetRibbons();
            AddIn.OnStartup();
            foreach (RibbonBase ribbon in Ribbons) ribbon.OnLoad();
            Api = (TPXLApi)AddIn.GetAutomationObject();
        }

        public RibbonButton Button(string name)
        {
            return Ribbons.SelectMany(r => r.Tabs).SelectMany(t => t.Groups).SelectMany(g => g.Items)
                .SelectMany(c => c is RibbonMenu m ? m.Items.Prepend(c) : new[] { c }).OfType<RibbonButton>().Single(b => b.Name == name);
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
                        seen.Add(form.GetType().Name + ": " + string.Join(" | ", Texts(form)));
                        var button = form.AcceptButton as Button ?? Controls(form).OfType<Button>().FirstOrDefault(b => b.Name == "btn_OK");
                        form.BeginInvoke(new Action(() => { if (button != null) button.PerformClick(); else form.Close(); }));
                    }
                };
                timer.Start();
                action();
            }
            return seen;
        }

        private static IEnumerable<Control> Controls(Control parent)
        {
            return parent.Controls.Cast<Control>().SelectMany(c => Controls(c).Prepend(c));
        }

        private static IEnumerable<string> Texts(Form form)
        {
            return Controls(form).Where(c => (c is Label || c is TextBox) && !string.IsNullOrWhiteSpace(c.Text)).Select(c => c.Text.Trim());
        }
    }
}
