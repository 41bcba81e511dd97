// Example host: does what Excel (not rebuilt here) does for the add-in, and no more. It opens a workbook
// through the Excel stand-in, creates ThisAddIn as the VSTO runtime does, loads its ribbon and starts it, then
// carries out the steps given, as a user in Excel would, and answers each dialog the add-in shows with its
// default button, printing what the dialog says.
// Run: ExcelHost.exe <workbook.xlsx> [step ...]; a step is
//   a ribbon control name (btn_Open, btn_Calc, ...)            click it
//   api:Method[;arg...]                                        call TPXLApi (the add-in's automation object)
//   editmode                                                   Excel enters cell edit mode
//   type:Sheet;row;col;value                                    type into a cell (the sheet is added if missing)
//   select:Sheet;row;col                                       click a cell of that sheet (it becomes the active cell)
//   save                                                       save the workbook
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Microsoft.Office.Tools.Ribbon;
using Excel = Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
    public static class Program
    {
        private static readonly List<Form> answered = new List<Form>();
        private static int ticksOnTop;

        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.Error.WriteLine("usage: ExcelHost.exe <workbook.xlsx> [step ...]");
                return 2;
            }
            var excel = new Excel.Application();
            string path = Path.GetFullPath(args[0]);
            if (File.Exists(path)) excel.Workbooks.Open(path);
            else excel.Workbooks.Add().SaveAs(path);

            // The user is there from the start: the add-in's startup may show a dialog too.
            var timer = new Timer { Interval = 250 };
            timer.Tick += (s, e) => AnswerDialogs();
            timer.Start();
            RibbonBase[] ribbons;
            var addIn = Load(excel, out ribbons);

            foreach (string step in args.Skip(1))
            {
                Console.WriteLine("> " + step);
                string[] parts = step.Split(';');
                if (step == "editmode")
                    excel.CommandBars["Worksheet Menu Bar"].Controls.Add(new CommandBarControl { Type = 1, Id = 18, Enabled = false });
                else if (step == "save")
                    excel.ActiveWorkbook.Save();
                else if (step.StartsWith("type:"))
                    TypeIntoCell(excel, parts[0].Substring(5), int.Parse(parts[1]), int.Parse(parts[2]), parts[3]);
                else if (step.StartsWith("select:"))
                    ((Excel.Worksheet)excel.ActiveWorkbook.Worksheets[parts[0].Substring(7)]).Cells[int.Parse(parts[1]), int.Parse(parts[2])].Select();
                else if (step.StartsWith("api:"))
                    CallApi(addIn.GetAutomationObject(), parts[0].Substring(4), parts.Skip(1).ToArray());
                else
                {
                    RibbonButton button = Controls(ribbons).OfType<RibbonButton>().FirstOrDefault(b => b.Name == step);
                    if (button == null) Console.WriteLine("no ribbon button " + step);
                    else if (!button.Enabled || !button.Visible) Console.WriteLine(step + " is disabled: " + button.ScreenTip);
                    else
                    {
                        // Office reports nothing of an exception a ribbon callback lets out.
                        try { button.PerformClick(); }
                        catch (Exception e) { Console.WriteLine("(the click ended in " + e.GetType().Name + ": " + e.Message.Split('\n')[0] + ")"); }
                    }
                }
                Application.DoEvents();
            }
            Console.WriteLine("status bar: " + excel.StatusBar);
            foreach (RibbonControl c in Controls(ribbons).Where(c => c.Visible && (c.Name.StartsWith("label_") || c.Name.StartsWith("btn_Notification") || c.Name.StartsWith("btn_ProjectFile"))))
                Console.WriteLine("ribbon " + c.Name + ": " + c.Label);
            excel.Quit();
            addIn.OnShutdown();
            timer.Stop();
            return 0;
        }

        // What Office does with the add-in: creates it, builds its ribbon, starts it and shows the ribbon.
        public static TruePlanningXLAddin.ThisAddIn Load(Excel.Application excel, out RibbonBase[] ribbons)
        {
            var addIn = new TruePlanningXLAddin.ThisAddIn(new Microsoft.Office.Tools.Excel.ApplicationFactory(), excel);
            ribbons = addIn.GetRibbons();
            addIn.OnStartup();
            foreach (RibbonBase ribbon in ribbons) ribbon.OnLoad();
            return addIn;
        }

        public static IEnumerable<RibbonControl> Controls(IEnumerable<RibbonBase> ribbons)
        {
            foreach (RibbonGroup group in ribbons.SelectMany(r => r.Tabs).SelectMany(t => t.Groups))
                foreach (RibbonControl c in group.Items)
                {
                    yield return c;
                    if (c is RibbonMenu menu) foreach (RibbonControl item in menu.Items) yield return item;
                }
        }

        private static void TypeIntoCell(Excel.Application excel, string sheetName, int row, int col, string value)
        {
            Excel.Workbook book = excel.ActiveWorkbook;
            Excel.Worksheet sheet = book.Worksheets.Cast<Excel.Worksheet>().FirstOrDefault(w => w.Name == sheetName);
            if (sheet == null)
            {
                sheet = book.Worksheets.Add();
                sheet.Name = sheetName;
            }
            Excel.Range cell = sheet.Cells[row, col];
            double number;
            cell.Value2 = double.TryParse(value, out number) ? (object)number : value;
        }

        private static void CallApi(object api, string name, string[] args)
        {
            var method = api.GetType().GetMethods().First(m => m.Name == name && m.GetParameters().Length == args.Length);
            object[] values = method.GetParameters().Select((p, i) => Convert.ChangeType(args[i], p.ParameterType)).ToArray();
            object result = method.Invoke(api, values);
            if (result is Array array) result = string.Join(", ", array.Cast<object>());
            if (method.ReturnType != typeof(void)) Console.WriteLine(name + " returned: " + result);
        }

        // The user reads each dialog and presses its default button (OK, Yes, the first choice); a dialog that
        // stays open after that (a file dialog with no name given) is cancelled.
        private static void AnswerDialogs()
        {
            Form top = answered.LastOrDefault(f => f.Visible);
            if (top != null && !Application.OpenForms.Cast<Form>().Any(f => f.Visible && !answered.Contains(f)) && ++ticksOnTop > 4)
            {
                Console.WriteLine("[dialog] " + top.Text + ": cancelled");
                ticksOnTop = 0;
                top.BeginInvoke(new Action(() => { if (top.CancelButton is Button cancel) cancel.PerformClick(); else top.Close(); }));
            }
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
            {
                if (!form.Visible || answered.Contains(form)) continue;
                answered.Add(form);
                ticksOnTop = 0;
                Console.WriteLine("[dialog] " + form.GetType().Name + " \"" + form.Text + "\": " + string.Join(" | ", Texts(form)));
                PressDefault(form);
            }
        }

        // The user presses the dialog's default button (its accept button, else OK), or closes a dialog that has none.
        public static void PressDefault(Form form)
        {
            var button = form.AcceptButton as Button ?? AllControls(form).OfType<Button>().FirstOrDefault(b => b.Name == "btn_OK");
            form.BeginInvoke(new Action(() => { if (button != null) button.PerformClick(); else form.Close(); }));
        }

        private static IEnumerable<Control> AllControls(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control child in AllControls(c)) yield return child;
            }
        }

        public static IEnumerable<string> Texts(Form form)
        {
            return AllControls(form).Where(c => (c is Label || c is TextBox) && !string.IsNullOrWhiteSpace(c.Text)).Select(c => c.Text.Trim());
        }
    }
}
