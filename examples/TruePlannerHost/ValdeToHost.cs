// Example host for 019 ValdeTo: the client's findings search window. It hosts FindingsSearchControl as the native
// client does (adapter window, data-set cache folder and search text, the Enter key handed on, databases disconnected
// on close) and prints each finding the control sends to that window. Run:
//   TruePlannerHost.exe -valdeto <DataSetCache folder> [search text] [step ...]
// a step is find=text (typed into the search box, then Enter), filter:Category=value or filter:Category/Min=value
// (or /Max), or the name of a data set or finding to select; with steps given, one runs every second and the window then closes.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ValdeTo;
using ValdeTo.Message;

namespace TruePlannerHost
{
    public class ValdeToHost : Form
    {
        public readonly FindingsSearchControl SearchControl = new FindingsSearchControl();
        public readonly List<string> Received = new List<string>();

        public ValdeToHost(string cacheFolder, string searchString)
        {
            Text = "TruePlanner - Findings";
            ClientSize = new Size(1000, 700);
            Controls.Add(SearchControl);
            SearchControl.SetAdapterDllPtr(new AdapterWindow(this).Handle);
            Shown += (s, e) => { SearchControl.SetDefaultValues(cacheFolder, searchString); Print(); };
            FormClosed += (s, e) => SearchControl.DisconnectAllDatabases();
        }

        public static void Run(string[] args)
        {
            var host = new ValdeToHost(args[1], args.ElementAtOrDefault(2) ?? "");
            var steps = new Queue<string>(args.Skip(3));
            var timer = new Timer { Interval = 1000 };
            timer.Tick += (s, e) =>
            {
                if (steps.Count == 0) { timer.Stop(); host.Close(); }
                else host.Step(steps.Dequeue());
            };
            if (steps.Count > 0) host.Shown += (s, e) => timer.Start();
            Application.Run(host);
        }

        T Find<T>(string name) where T : Control => (T)SearchControl.Controls.Find(name, true).Single();

        IEnumerable<DataGridViewRow> Rows(string grid) => Find<DataGridView>(grid).Rows.Cast<DataGridViewRow>();

        /// <summary>Does what the user does: types a search and presses Enter, sets a filter, or clicks a data set or finding.</summary>
        public void Step(string step)
        {
            Console.WriteLine("> " + step);
            if (step.StartsWith("find="))
            {
                Find<TextBox>("textBoxSearch").Text = step.Substring(5);
                SearchControl.EnterKeyPressed();
            }
            else if (step.StartsWith("filter:"))
            {
                string[] filter = step.Substring(7).Split('=');
                SetFilter(filter[0], filter[1]);
            }
            else
            {
                DataGridViewRow row = Rows("dataGridViewDataSets").Concat(Rows("dataGridViewFindings")).FirstOrDefault(r => Convert.ToString(r.Cells["Name"].Value) == step);
                if (row == null) Console.WriteLine("nothing shows " + step);
                else row.Selected = true;
            }
            Print();
        }

        /// <summary>Enters value for a category of the filter grid, or for its Min or Max (Category/Min).</summary>
        void SetFilter(string path, object value)
        {
            var grid = Find<PropertyGrid>("propertyGridFilters");
            GridItem item = grid.SelectedGridItem;
            while (item?.Parent != null) item = item.Parent;
            Func<GridItem, IEnumerable<GridItem>> all = null;
            all = g => g.GridItems.Cast<GridItem>().SelectMany(c => new[] { c }.Concat(all(c)));
            foreach (string label in path.Split('/')) item = item == null ? null : all(item).FirstOrDefault(g => g.GridItemType == GridItemType.Property && g.Label == label);
            if (item == null) { Console.WriteLine("no filter " + path); return; }
            object old = item.Value;
            item.PropertyDescriptor.SetValue(item.Parent.GridItemType == GridItemType.Property ? item.Parent.Value : grid.SelectedObject, value);
            typeof(PropertyGrid).GetMethod("OnPropertyValueChanged", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(grid, new object[] { new PropertyValueChangedEventArgs(item, old) });
        }

        /// <summary>Prints what the window shows: data sets, filters, findings and the selected finding's contents.</summary>
        public void Print()
        {
            Console.WriteLine("  data sets: " + string.Join(", ", Rows("dataGridViewDataSets").Select(r => r.Cells["Name"].Value)));
            object filters = Find<PropertyGrid>("propertyGridFilters").SelectedObject;
            if (filters != null)
                Console.WriteLine("  filters: " + string.Join(", ", TypeDescriptor.GetProperties(filters).Cast<PropertyDescriptor>()
                    .Select(p => p.Name + "=" + p.Converter.ConvertToString(p.GetValue(filters)))));
            Console.WriteLine("  findings: " + string.Join(", ", Rows("dataGridViewFindings").Select(r => r.Cells["Name"].Value)));
            Console.WriteLine("  contents: " + string.Join(", ", Rows("dataGridViewFindingContents").Select(r => r.Cells["Column"].Value + " " + r.Cells["Value"].Value)));
        }

        /// <summary>The client's adapter window, which the control sends the selected finding to (lParam: its JSON).</summary>
        class AdapterWindow : NativeWindow
        {
            readonly ValdeToHost _host;

            public AdapterWindow(ValdeToHost host)
            {
                _host = host;
                CreateHandle(new CreateParams { Caption = "Adapter" });
            }

            protected override void WndProc(ref Message m)
            {
                if (m.Msg == TID.DOTNETMESSAGE_SELECTEDFINDING)
                {
                    _host.Received.Add(Marshal.PtrToStringUni(m.LParam));
                    Console.WriteLine("DOTNETMESSAGE_SELECTEDFINDING " + _host.Received.Last());
                    return;
                }
                base.WndProc(ref m);
            }
        }
    }
}
