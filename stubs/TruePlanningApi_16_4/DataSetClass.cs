// Plain stand-in of the cost tool's grid data engine: one grid over the project's file, as the callers
// read it (sparse cells, column and row descriptors) and write it back. Called members only.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace TruePlanningApi_16_4
{
    /// <summary>
    /// Grid types whose name holds "DataItem" have one row per cost object and per each of its Inputs and Metrics (DataItemGrid.cs);
    /// "Metric" or "Output" grids one row per cost object with its metrics as columns; any other grid one
    /// row per cost object with its inputs as columns. The "ColumnInfo" list (names joined by ";") picks
    /// the columns; the engine's fixed columns among them come first, in its own order. A cell is the
    /// row element's attribute of the column's name without spaces, else the
    /// value of the cost object's input or metric of that name, else the cost object's attribute; "Row",
    /// "Indent", "Cost Object Name" (the definition), "Full Path", "Include" ("Yes" unless set) and "CostOject Row" are worked out.
    /// The calculator engines (feature CalculatorName) have one row per cost object of the catalog calculator's
    /// definition, its inputs (kept in the cost object's Calculator element) or outputs as columns; GridName
    /// "Units" asks for the units grid.
    /// </summary>
    public partial class DataSetClass : DataSet
    {
        readonly ProjectClass _project;
        readonly string _gridName;
        readonly bool _items;
        readonly List<CostObjectClass> _costObjects;
        readonly List<XElement> _rows;
        readonly string[] _columns;
        bool _cleared;
        DataSetClass _units;
        bool _isUnits;
        readonly XElement _calculator;

        public DataSetClass(ProjectClass project, GridOptionsClass options)
        {
            _project = project;
            _gridName = options.GetFeatureValue("GridName") ?? options.GridType;
            _items = options.GridType.Contains("DataItem");
            string child = options.GridType.Contains("Metric") || options.GridType.Contains("Output") ? "Metric" : "Input";
            _calculator = options.GridType.StartsWith("CProjectElementCalculator") ? CatalogDataSet.Catalog.Elements("Calculator").FirstOrDefault(c => (string)c.Attribute("Name") == options.GetFeatureValue("CalculatorName")) : null;
            _isUnits = _calculator != null && _gridName == "Units";
            _costObjects = project.AllCostObjects.Where(c => _calculator == null || _calculator.Elements("Input").Any(i => (string)i.Attribute("CODefName") == c.DefinitionName)).ToList();
            _rows = _items ? _costObjects.SelectMany(c => c.Element.Elements().Where(e => e.Name == "Input" || e.Name == "Metric").Prepend(c.Element)).ToList()
                           : _costObjects.Select(c => c.Element).ToList();
            string columnInfo = options.GetFeatureList("ColumnInfo");
            string[] fixedColumns = FixedColumns(options.GridType), requested = columnInfo.Split(';').Where(c => c != "").ToArray();
            _columns = columnInfo != "" ? fixedColumns.Intersect(requested).Concat(requested.Where(c => !fixedColumns.Contains(c))).ToArray()
                : _calculator != null ? new[] { "Indent", "Row", "Name", "Cost Object Name", "Id" }.Take(child == "Input" ? 5 : 4).Concat(_calculator.Elements(child == "Input" ? "Input" : "Output").Select(e => (string)e.Attribute("Name"))).ToArray()
                : new[] { "Name", "Indent" }.Concat(_rows.SelectMany(r => r.Elements(child)).Select(e => (string)e.Attribute("Name")).Distinct()).ToArray();
        }

        /// <summary>The input, metric and attribute engines' fixed columns, in the engine's own order.</summary>
        internal static string[] FixedColumns(string gridType) =>
            gridType == "CProjectElementInputDataEngine" ? new[] { "Indent", "Row", "Name", "Cost Object Name", "WorksheetSetName", "SkipRun", "LinkPath", "Start Date" }
            : gridType == "CProjectElementMetricDataEngine" || gridType == "CProjectElementAttributeDataEngine" ? new[] { "Indent", "Row", "Name", "Cost Object Name" }
            : new string[0];

        public int GetDataGridCount() => _cleared ? 0 : _items ? 2 : 1;
        public int GetRowCount(int gridIndex) => Grid(gridIndex)._rows.Count;
        public int GetColumnCount(int gridIndex) => Grid(gridIndex)._columns.Length;
        public string GetGridName(int gridIndex) => Grid(gridIndex)._gridName;

        /// <summary>One row per column: [i, 0] is its caption.</summary>
        public Array GetColumnDescriptor(int gridIndex)
        {
            if (gridIndex != 0) return Grid(gridIndex).GetColumnDescriptor(0);
            var descriptor = new object[_columns.Length, 1];
            for (int i = 0; i < _columns.Length; i++) descriptor[i, 0] = _columns[i];
            return descriptor;
        }

        /// <summary>One row per grid row: [j, 0] the Id, [j, 1] the name, [j, 2] the cost object's level.</summary>
        public Array GetRowDescriptor(int gridIndex)
        {
            if (gridIndex != 0) return Grid(gridIndex).GetRowDescriptor(0);
            var descriptor = new object[_rows.Count, 3];
            for (int j = 0; j < _rows.Count; j++)
            {
                descriptor[j, 0] = (string)_rows[j].Attribute("Id");
                descriptor[j, 1] = (string)_rows[j].Attribute("Name");
                descriptor[j, 2] = CostObjectOf(j).Level;
            }
            return descriptor;
        }

        /// <summary>The cells that hold a value, one per row as (row, column, value); none once the data is cleared.</summary>
        public Array GetGrid(int gridIndex)
        {
            if (gridIndex != 0) return Grid(gridIndex).GetGrid(0);
            var cells = new List<object[]>();
            for (int j = 0; j < (_cleared ? 0 : _rows.Count); j++)
                for (int i = 0; i < _columns.Length; i++)
                {
                    object value = Cell(j, i);
                    if (value != null) cells.Add(new[] { j, i, value });
                }
            var grid = new object[cells.Count, 3];
            for (int k = 0; k < cells.Count; k++)
                for (int n = 0; n < 3; n++) grid[k, n] = cells[k][n];
            return grid;
        }

        public Value GetValue(int gridIndex, int rowIndex, int columnIndex) => new ValueClass(Grid(gridIndex).Cell(rowIndex, columnIndex));
        public void SetString(int gridIndex, GridOptions GridOptions, int rowIndex, int columnIndex, string pVal) => Grid(gridIndex).Write(rowIndex, columnIndex, pVal);
        public void SetValue(int gridIndex, GridOptions GridOptions, int rowIndex, int columnIndex, Value pVal) => Grid(gridIndex).Write(rowIndex, columnIndex, ((ValueClass)pVal).Data);

        /// <summary>Writes each (row, column, value) of the array into the project.</summary>
        public void SetGrid(int gridIndex, GridOptions GridOptions, Array pVal)
        {
            var cells = (object[,])pVal;
            for (int k = 0; k < cells.GetLength(0); k++)
                Grid(gridIndex).Write(Convert.ToInt32(cells[k, 0]), Convert.ToInt32(cells[k, 1]), cells[k, 2]);
        }

        public void ClearData() => _cleared = true;
        public void ClearDataButKeepThisGrid(string gridName) => _cleared = gridName != _gridName;

        /// <summary>Grid 1 holds the units of grid 0's inputs and metrics, or a data item grid's cost object properties.</summary>
        DataSetClass Grid(int gridIndex)
        {
            if (gridIndex == 1 && _items) return Properties();
            if (gridIndex == 1 && !_isUnits)
            {
                if (_units == null) { _units = (DataSetClass)MemberwiseClone(); _units._isUnits = true; }
                return _units;
            }
            if (gridIndex != 0) throw new COMException("No grid " + gridIndex);
            return this;
        }

        CostObjectClass CostObjectOf(int row) => _costObjects.First(c => c.Element == (_rows[row].Name == "CostObject" ? _rows[row] : _rows[row].Parent));

        object Cell(int row, int column)
        {
            if (_items && ItemCell(row, _columns[column]) is object item) return item;
            XElement target = Target(row, column, out string attribute);
            string unit = (string)_calculator?.Elements("Input").FirstOrDefault(i => (string)i.Attribute("Name") == _columns[column])?.Attribute("Units");
            if (target != null) return _isUnits ? (attribute == "Value" ? (string)target.Attribute("Unit") ?? unit : null) : (string)target.Attribute(attribute);
            if (_isUnits) return unit;
            CostObjectClass co = CostObjectOf(row);
            switch (_columns[column])
            {
                case "Row": return row + 1;
                case "Indent": return co.Level;
                case "Cost Object Name": return co.DefinitionName;
                case "Full Path": return co.Path;
                case "Include": return "Yes";
                case "CostOject Row": return co.Row + 1;
                default: return null;
            }
        }

        void Write(int row, int column, object value)
        {
            XElement target = Target(row, column, out string attribute);
            if (target == null && _calculator?.Elements("Input").Any(i => (string)i.Attribute("Name") == _columns[column]) == true)
            {
                XElement calculator = CalculatorOf(row) ?? new XElement("Calculator", new XAttribute("Name", (string)_calculator.Attribute("Name")));
                if (calculator.Parent == null) _rows[row].Add(calculator);
                calculator.Add(target = new XElement("Input", new XAttribute("Name", _columns[column])));
                attribute = _isUnits ? "Unit" : "Value";
            }
            target = target ?? _rows[row];
            target.SetAttributeValue(attribute, Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
            _project.MarkDirty();
        }

        /// <summary>The row's Calculator element of this grid's calculator, if it holds any input yet.</summary>
        XElement CalculatorOf(int row) => _calculator == null ? null : _rows[row].Elements("Calculator").FirstOrDefault(c => (string)c.Attribute("Name") == (string)_calculator.Attribute("Name"));

        /// <summary>The element and attribute that hold a cell, or null when no element holds it.</summary>
        XElement Target(int row, int column, out string attribute)
        {
            string name = _columns[column];
            string local = attribute = name.Replace(" ", "");
            XElement element = _rows[row];
            if (element.Attributes().Any(a => a.Name.LocalName == local)) return element;
            XElement item = (CalculatorOf(row)?.Elements() ?? Enumerable.Empty<XElement>()).Concat(CostObjectOf(row).Element.Elements())
                .FirstOrDefault(e => (e.Name == "Input" || e.Name == "Metric") && (string)e.Attribute("Name") == name);
            if (item != null) { attribute = "Value"; return item; }
            XElement parent = _items ? element.Parent : null;
            return parent != null && parent.Attributes().Any(a => a.Name.LocalName == local) ? parent : null;
        }
    }
}
