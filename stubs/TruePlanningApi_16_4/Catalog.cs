// Plain stand-in of the cost tool's definitions catalog (cost object definitions, their inputs and
// outputs, data types, units, selection lists, escalations, calculators): the tool ships it as data,
// here one plain file, Catalog.xml, beside this assembly. Its Grid elements say which rows and columns
// each catalog grid engine shows; the grids read the rest of the file. Called members only.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace TruePlanningApi_16_4
{
    /// <summary>
    /// A grid is one Grid element of Catalog.xml (several, for a request whose GridName lists several):
    /// Rows is a path of element names from the catalog down ("CostObjectDefinition/Input"); a step
    /// "Calculator[Name=CalculatorName]" keeps the elements whose Name is the request's feature
    /// CalculatorName. A path that starts with "@ProjectPath" starts at the project file the request
    /// names. Columns (names joined by ";") are the columns when the request's ColumnInfo list is
    /// empty. A cell is the attribute of the column's name without spaces on the row or, failing that,
    /// on its nearest ancestor, else the Default of the Grid's Column element of that name; a Column
    /// element with Of and Attribute reads that attribute of the nearest element named Of instead.
    /// A Grid marked WithoutProject answers only requests that name no ProjectToken.
    /// </summary>
    public class CatalogDataSet : DataSet
    {
        static XElement _catalog;

        /// <summary>The catalog file, read once.</summary>
        public static XElement Catalog
        {
            get
            {
                string file = Path.Combine(Path.GetDirectoryName(typeof(CatalogDataSet).Assembly.Location), "Catalog.xml");
                return _catalog ?? (_catalog = File.Exists(file) ? XDocument.Load(file).Root : new XElement("Catalog"));
            }
        }

        /// <summary>The catalog's grids for the request, none when the grid type is not a catalog grid.</summary>
        public static DataSet For(GridOptionsClass options)
        {
            string[] names = (options.GetFeatureValue("GridName") ?? options.GridType).Split(';');
            bool project = options.GetFeatureValue("ProjectToken") != null;
            var grids = Catalog.Elements("Grid").Where(g => (string)g.Attribute("Type") == options.GridType && !(project && ((bool?)g.Attribute("WithoutProject") ?? false))).ToList();
            if (grids.Count == 0) return null;
            return new CatalogDataSet(names.Select(n => grids.FirstOrDefault(g => (string)g.Attribute("Name") == n) ?? grids[0]).ToList(), options);
        }

        /// <summary>What a new cost object of the definition holds: its inputs at their defaults and its outputs at 0.</summary>
        internal static IEnumerable<XElement> NewItems(string definition)
        {
            XElement def = Catalog.Elements("CostObjectDefinition").FirstOrDefault(d => (string)d.Attribute("Name") == definition);
            if (def == null) throw new COMException("No cost object definition " + definition);
            string Type(XElement e) => (string)Catalog.Elements("DataType").FirstOrDefault(t => (string)t.Attribute("ValueType") == (string)e.Attribute("DataType"))?.Attribute("ShortName");
            foreach (XElement i in def.Elements("Input").Where(i => (string)i.Attribute("IsSeparator") != "1"))
                yield return new XElement("Input", new XAttribute("Name", (string)i.Attribute("Name")), new XAttribute("DataType", Type(i) ?? "Number"),
                    new XAttribute("Unit", (string)i.Attribute("Units") ?? ""), new XAttribute("Value", (string)i.Attribute("DefaultValue") ?? ""),
                    new XAttribute("RiskInput", (string)i.Attribute("IsRiskInput") == "1" ? "true" : "false"));
            foreach (XElement o in def.Elements("Output").Where(o => (string)o.Attribute("IsSeparator") != "1"))
                yield return new XElement("Metric", new XAttribute("Name", (string)o.Attribute("Name")), new XAttribute("DataType", Type(o) ?? "Number"), new XAttribute("Value", "0"));
        }

        readonly List<XElement> _grids;
        readonly List<List<XElement>> _rows = new List<List<XElement>>();
        readonly List<string[]> _columns = new List<string[]>();
        bool _cleared;

        CatalogDataSet(List<XElement> grids, GridOptionsClass options)
        {
            _grids = grids;
            string columnInfo = options.GetFeatureList("ColumnInfo");
            foreach (XElement grid in grids)
            {
                IEnumerable<XElement> rows = new[] { Catalog };
                foreach (string step in ((string)grid.Attribute("Rows")).Split('/'))
                {
                    if (step == "@ProjectPath")
                    {
                        string path = options.GetFeatureValue("ProjectPath");
                        if (!File.Exists(path)) throw new COMException("Cannot open " + path);
                        rows = new[] { XDocument.Load(path).Root };
                        continue;
                    }
                    string[] parts = step.TrimEnd(']').Split('[', '=');
                    rows = rows.Elements(parts[0]);
                    if (parts.Length == 3) rows = rows.Where(e => (string)e.Attribute(parts[1]) == options.GetFeatureValue(parts[2]));
                }
                _rows.Add(rows.ToList());
                _columns.Add((columnInfo != "" ? columnInfo : (string)grid.Attribute("Columns")).Split(';').Where(c => c != "").ToArray());
            }
        }

        public int GetDataGridCount() => _cleared ? 0 : _grids.Count;
        public int GetRowCount(int gridIndex) => _rows[gridIndex].Count;
        public int GetColumnCount(int gridIndex) => _columns[gridIndex].Length;
        public string GetGridName(int gridIndex) => (string)_grids[gridIndex].Attribute("Name") ?? (string)_grids[gridIndex].Attribute("Type");

        /// <summary>One row per column: [i, 0] is its caption.</summary>
        public Array GetColumnDescriptor(int gridIndex)
        {
            var descriptor = new object[_columns[gridIndex].Length, 1];
            for (int i = 0; i < descriptor.Length; i++) descriptor[i, 0] = _columns[gridIndex][i];
            return descriptor;
        }

        /// <summary>One row per grid row: [j, 0] the Id, [j, 1] the name, [j, 2] 0.</summary>
        public Array GetRowDescriptor(int gridIndex)
        {
            var descriptor = new object[_rows[gridIndex].Count, 3];
            for (int j = 0; j < _rows[gridIndex].Count; j++)
            {
                descriptor[j, 0] = (string)_rows[gridIndex][j].Attribute("Id");
                descriptor[j, 1] = (string)_rows[gridIndex][j].Attribute("Name");
                descriptor[j, 2] = 0;
            }
            return descriptor;
        }

        /// <summary>The cells that hold a value as (row, column, value).</summary>
        public Array GetGrid(int gridIndex)
        {
            var cells = new List<object[]>();
            for (int j = 0; j < _rows[gridIndex].Count; j++)
                for (int i = 0; i < _columns[gridIndex].Length; i++)
                {
                    string value = Cell(gridIndex, j, i);
                    if (value != null) cells.Add(new object[] { j, i, value });
                }
            var grid = new object[cells.Count, 3];
            for (int k = 0; k < cells.Count; k++)
                for (int n = 0; n < 3; n++) grid[k, n] = cells[k][n];
            return grid;
        }

        string Cell(int gridIndex, int row, int column)
        {
            string name = _columns[gridIndex][column].Replace(" ", "");
            XElement declared = _grids[gridIndex].Elements("Column").FirstOrDefault(c => ((string)c.Attribute("Name")).Replace(" ", "") == name);
            var elements = _rows[gridIndex][row].AncestorsAndSelf();
            if (declared?.Attribute("Of") != null)
                return (string)elements.FirstOrDefault(e => e.Name == (string)declared.Attribute("Of"))?.Attribute((string)declared.Attribute("Attribute"));
            return elements.Select(e => (string)e.Attribute(name)).FirstOrDefault(v => v != null) ?? (string)declared?.Attribute("Default");
        }

        public Value GetValue(int gridIndex, int rowIndex, int columnIndex) => new ValueClass(Cell(gridIndex, rowIndex, columnIndex));
        public void SetString(int gridIndex, GridOptions GridOptions, int rowIndex, int columnIndex, string pVal) => throw new COMException("The catalog is read only");
        public void SetValue(int gridIndex, GridOptions GridOptions, int rowIndex, int columnIndex, Value pVal) => throw new COMException("The catalog is read only");
        public void SetGrid(int gridIndex, GridOptions GridOptions, Array pVal) => throw new COMException("The catalog is read only");
        public void ClearData() => _cleared = true;
        public void ClearDataButKeepThisGrid(string gridName) => _cleared = !_grids.Any(g => GetGridName(_grids.IndexOf(g)) == gridName);
    }

    /// <summary>
    /// The input differences of a project: one cell holding {"inputDiffData": [...]}, a row per cost
    /// object that has inputs off its definition's defaults (costObjectName, costObjectType, category,
    /// notes) followed by a row per such input (inputName, defaultValue, defaultUnits, value, units).
    /// </summary>
    public class InputDiffDataSet : JsonDataSet
    {
        public InputDiffDataSet(ProjectClass project)
        {
            var rows = new List<Dictionary<string, string>>();
            foreach (CostObjectClass co in project.AllCostObjects)
            {
                XElement def = CatalogDataSet.Catalog.Elements("CostObjectDefinition").FirstOrDefault(d => (string)d.Attribute("Name") == co.DefinitionName);
                var changed = co.Element.Elements("Input").Select(i => new { Input = i, Def = def?.Elements("Input").FirstOrDefault(d => (string)d.Attribute("Name") == (string)i.Attribute("Name")) })
                    .Where(x => x.Def == null || (string)x.Def.Attribute("DefaultValue") != (string)x.Input.Attribute("Value") || ((string)x.Def.Attribute("Units") ?? "") != ((string)x.Input.Attribute("Unit") ?? "")).ToList();
                if (changed.Count == 0) continue;
                rows.Add(new Dictionary<string, string> { ["costObjectName"] = co.Name, ["costObjectType"] = co.DefinitionName, ["category"] = "Cost Object", ["notes"] = co.Note });
                rows.AddRange(changed.Select(x => new Dictionary<string, string>
                {
                    ["costObjectType"] = "", ["inputName"] = (string)x.Input.Attribute("Name"), ["defaultValue"] = (string)x.Def?.Attribute("DefaultValue") ?? "",
                    ["defaultUnits"] = (string)x.Def?.Attribute("Units") ?? "", ["value"] = (string)x.Input.Attribute("Value") ?? "", ["units"] = (string)x.Input.Attribute("Unit") ?? "",
                    ["category"] = x.Def == null ? "Added" : "Changed", ["notes"] = (string)x.Input.Attribute("Note") ?? ""
                }));
            }
            _grids.Add(new KeyValuePair<string, string>("InputDiff", new System.Web.Script.Serialization.JavaScriptSerializer().Serialize(new Dictionary<string, object> { ["inputDiffData"] = rows })));
        }
    }
}
