using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ValdeTo;
using ValdeTo.Message;
using ValdeTo.Model;
using Xunit;

namespace ValdeTo.Tests
{
    /// <summary>The client's adapter window, which receives the control's messages.</summary>
    class AdapterWindow : NativeWindow
    {
        public readonly List<string> Received = new List<string>();

        public AdapterWindow() { CreateHandle(new CreateParams { Caption = "Adapter" }); }

        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            if (m.Msg == TID.DOTNETMESSAGE_SELECTEDFINDING) { Received.Add(Marshal.PtrToStringUni(m.LParam)); return; }
            base.WndProc(ref m);
        }
    }

    public class FindingsSearchControlTests : IDisposable
    {
        readonly string folder = Path.Combine(Path.GetTempPath(), "ValdeTo" + Guid.NewGuid().ToString("N"));
        readonly string cache;
        readonly Form host = new Form();
        readonly FindingsSearchControl control = new FindingsSearchControl();
        readonly AdapterWindow adapter = new AdapterWindow();

        public FindingsSearchControlTests()
        {
            cache = FindingsDataSet.Create(folder);
            host.Controls.Add(control);
            host.Show();
            control.SetAdapterDllPtr(adapter.Handle);
        }

        public void Dispose()
        {
            control.DisconnectAllDatabases();
            host.Close();
            DotNetMessage.AdapterDllPtr = IntPtr.Zero;
            Directory.Delete(folder, true);
        }

        T Find<T>(string name) where T : Control => (T)control.Controls.Find(name, true).Single();

        List<string> Column(string grid, string column) =>
            Find<DataGridView>(grid).Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells[column].Value)).ToList();

        void Select(string grid, string column, string text)
        {
            var dgv = Find<DataGridView>(grid);
            dgv.Rows.Cast<DataGridViewRow>().First(r => Convert.ToString(r.Cells[column].Value) == text).Selected = true;
        }

        /// <summary>Sets a filter as the user does in the grid: path is a category, or category/Min or /Max of a range.</summary>
        void SetFilter(string path, object value)
        {
            var grid = Find<PropertyGrid>("propertyGridFilters");
            GridItem item = grid.SelectedGridItem;
            while (item.Parent != null) item = item.Parent;
            Func<GridItem, IEnumerable<GridItem>> all = null;
            all = g => g.GridItems.Cast<GridItem>().SelectMany(c => new[] { c }.Concat(all(c)));
            foreach (string label in path.Split('/')) item = all(item).First(g => g.GridItemType == GridItemType.Property && g.Label == label);
            object old = item.Value;
            item.PropertyDescriptor.SetValue(item.Parent.GridItemType == GridItemType.Property ? item.Parent.Value : grid.SelectedObject, value);
            typeof(PropertyGrid).GetMethod("OnPropertyValueChanged", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(grid, new object[] { new PropertyValueChangedEventArgs(item, old) });
        }

        PropertyDescriptor Filter(string name) =>
            TypeDescriptor.GetProperties(Find<PropertyGrid>("propertyGridFilters").SelectedObject)[name];

        [Fact]
        public void SetDefaultValuesAndEnterSearchDataSetsByFullText()
        {
            control.SetDefaultValues(cache, "radar");
            Assert.Equal(new[] { "Radar Findings" }, Column("dataGridViewDataSets", "Name"));
            Assert.Equal(new[] { "Aerospace;Hardware" }, Column("dataGridViewDataSets", "Tags"));
            Assert.False(Find<DataGridView>("dataGridViewDataSets").Columns["ConnectionString"].Visible);

            Find<TextBox>("textBoxSearch").Text = "";
            control.EnterKeyPressed();
            Assert.Equal(new[] { "Radar Findings", "Software Findings" }, Column("dataGridViewDataSets", "Name"));
        }

        [Fact]
        public void FiltersNarrowFindingsAndTheCategoriesAfterThem()
        {
            control.SetDefaultValues(cache, "");
            Select("dataGridViewDataSets", "Name", "Radar Findings");
            Assert.Equal(3, Column("dataGridViewFindings", "Name").Count);
            var platforms = Filter("Platform").Converter.GetStandardValues().Cast<string>();
            Assert.Equal(new[] { "", "Airborne", "Ground" }, platforms);
            Assert.Equal("Radar Findings", Filter("Platform").Category);

            SetFilter("Platform", "Airborne");
            Assert.Equal(new[] { "Airborne radar cost", "Airborne radar weight" }, Column("dataGridViewFindings", "Name"));
            var weight = (NumericItem)Filter("Weight").GetValue(null);
            Assert.Equal(new[] { "10", "90" }, new[] { weight.Min, weight.Max });
            Assert.Equal("Airborne", Filter("Platform").GetValue(null));
            Assert.Equal(platforms, Filter("Platform").Converter.GetStandardValues().Cast<string>());

            SetFilter("Weight/Min", "55");
            Assert.Equal(new[] { "Airborne radar weight" }, Column("dataGridViewFindings", "Name"));

            SetFilter("Platform", "");
            SetFilter("Weight/Max", "600");
            Assert.Equal(new[] { "Ground radar cost", "Airborne radar weight" }, Column("dataGridViewFindings", "Name"));
        }

        [Fact]
        public void SelectingAFindingShowsItsContentsAndHandsItToTheHostAsJson()
        {
            control.SetDefaultValues(cache, "radar");
            Select("dataGridViewDataSets", "Name", "Radar Findings");
            Select("dataGridViewFindings", "Name", "Airborne radar cost");

            Assert.Equal(new[] { "Power", "Cost" }, Column("dataGridViewFindingContents", "Column"));
            var contents = Find<DataGridView>("dataGridViewFindingContents");
            Assert.Equal("Column", contents.Columns[0].Name);
            Assert.False(contents.Columns["DisplayOrder"].Visible);

            var json = Newtonsoft.Json.Linq.JObject.Parse(adapter.Received.Single());
            Assert.Equal(FindingsDataSet.RadarId.ToString(), (string)json["FindingDataSet"]["Id"]);
            Assert.Equal("Radar Findings", (string)json["FindingDataSet"]["Name"]);
            Assert.Equal("f1", (string)json["Finding"]["Id"]);
            Assert.Equal(12, (long)json["Finding"]["Observations"]);
        }

        [Fact]
        public void DataSetWithoutFindingsShowsNoFiltersOrFindings()
        {
            control.SetDefaultValues(cache, "software");
            Select("dataGridViewDataSets", "Name", "Software Findings");
            Assert.Null(Find<PropertyGrid>("propertyGridFilters").SelectedObject);
            Assert.Empty(Column("dataGridViewFindings", "Name"));
        }
    }
}
