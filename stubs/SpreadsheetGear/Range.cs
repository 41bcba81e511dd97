// Stand-in for SpreadsheetGear's cell ranges (not served): values, formulas, formats, fonts, borders,
// validation, search and DataTable transfer, with the members this suite calls, kept in EPPlus cells.
// Indexes are zero-based and relative to the range's top-left cell.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using OfficeOpenXml;
using OfficeOpenXml.DataValidation;
using OfficeOpenXml.Style;
using SpreadsheetGear.Data;

namespace SpreadsheetGear
{
    public enum ValueType { Empty, Number, Text, Logical, Error }
    public enum HAlign { General, Left, Center, Right }
    public enum FindLookIn { Values, Formulas }
    public enum LookAt { Whole, Part }
    public enum SearchOrder { ByRows, ByColumns }
    public enum SearchDirection { Next, Previous }
    public enum DeleteShiftDirection { Left, Up }
    public enum PasteType { Values }
    public enum PasteOperation { None }
    public enum BorderWeight { Thin, Thick }
    public enum ValidationType { List, InputOnly }
    public enum ValidationAlertStyle { Stop, Information }
    public enum ValidationOperator { None, Between }

    public struct Color
    {
        private readonly System.Drawing.Color _color;
        private Color(System.Drawing.Color color) { _color = color; }
        public static Color FromArgb(int red, int green, int blue) { return new Color(System.Drawing.Color.FromArgb(red, green, blue)); }
        internal static Color From(System.Drawing.Color color) { return new Color(color); }
        internal System.Drawing.Color ToDrawing() { return _color; }
    }

    public static class Colors
    {
        public static Color Black { get { return Color.From(System.Drawing.Color.Black); } }
        public static Color Red { get { return Color.From(System.Drawing.Color.Red); } }
        public static Color Orange { get { return Color.From(System.Drawing.Color.Orange); } }
        public static Color Gray { get { return Color.From(System.Drawing.Color.Gray); } }
        public static Color Transparent { get { return Color.From(System.Drawing.Color.Transparent); } }
    }

    public interface IFont
    {
        bool Bold { get; set; }
        bool Italic { get; set; }
        Color Color { get; set; }
        int ColorIndex { get; set; }
    }

    public interface IBorders
    {
        Color Color { get; set; }
        BorderWeight Weight { get; set; }
    }

    public interface IValidation
    {
        string InputMessage { get; set; }
        void Add(ValidationType type, ValidationAlertStyle alertStyle, ValidationOperator validationOperator, string formula1, string formula2);
        void Delete();
    }

    public interface IRange : IEnumerable
    {
        IRange this[int row, int column] { get; }
        IRange this[int row1, int column1, int row2, int column2] { get; }
        IRange this[string address] { get; }
        IRange Cells { get; }
        IRange Range { get; }
        IRange Rows { get; }
        IRange Columns { get; }
        IRange EntireRow { get; }
        IRange EntireColumn { get; }
        IRange CurrentRegion { get; }
        IWorksheet Worksheet { get; }
        int Row { get; }
        int Column { get; }
        int RowCount { get; }
        int ColumnCount { get; }
        bool IsEntireRows { get; }
        string Address { get; }
        object Value { get; set; }
        string Formula { get; set; }
        string Text { get; }
        string Entry { get; set; }
        ValueType ValueType { get; }
        string NumberFormat { get; set; }
        HAlign HorizontalAlignment { get; set; }
        int IndentLevel { get; set; }
        int Orientation { get; set; }
        double RowHeight { get; set; }
        bool Locked { get; set; }
        bool Hidden { get; set; }
        bool WrapText { get; set; }
        double ColumnWidth { get; set; }
        IFont Font { get; }
        IBorders Borders { get; }
        IValidation Validation { get; }
        void Activate();
        void Select();
        void Clear();
        void ClearContents();
        void ClearOutline();
        void Group();
        void Merge();
        void AutoFit();
        void AutoFilter();
        void Insert();
        void Delete();
        void Delete(DeleteShiftDirection shift);
        void Copy(IRange destination);
        void Copy(IRange destination, PasteType pasteType, PasteOperation pasteOperation, bool skipBlanks, bool transpose);
        IRange Find(object what, IRange after, FindLookIn lookIn, LookAt lookAt, SearchOrder searchOrder, SearchDirection searchDirection, bool matchCase);
        void CopyFromDataTable(DataTable dataTable, SetDataFlags flags);
        DataTable GetDataTable(GetDataFlags flags);
        DataSet GetDataSet(GetDataFlags flags);
    }

    internal class CellRange : IRange, IFont, IBorders, IValidation
    {
        private readonly Worksheet _sheet;
        private readonly int _r1, _c1, _r2, _c2;
        private enum Kind { Cells, Rows, Columns }
        private readonly Kind _kind;

        public CellRange(Worksheet sheet, int r1, int c1, int r2, int c2) : this(sheet, r1, c1, r2, c2, Kind.Cells) { }

        private CellRange(Worksheet sheet, int r1, int c1, int r2, int c2, Kind kind)
        {
            _sheet = sheet;
            _r1 = Math.Min(r1, r2); _r2 = Math.Max(r1, r2);
            _c1 = Math.Min(c1, c2); _c2 = Math.Max(c1, c2);
            _kind = kind;
        }

        private ExcelWorksheet Sheet { get { return _sheet.Sheet; } }
        private ExcelRange Excel { get { return Sheet.Cells[_r1 + 1, _c1 + 1, _r2 + 1, _c2 + 1]; } }
        private ExcelRange Cell(int row, int col) { return Sheet.Cells[row + 1, col + 1]; }

        // Whole rows and whole columns are bounded by the sheet's used area.
        private int LastRow { get { var d = Sheet.Dimension; return !IsEntireColumns ? _r2 : d == null ? _r1 : Math.Min(_r2, Math.Max(_r1, d.End.Row - 1)); } }
        private int LastColumn { get { var d = Sheet.Dimension; return !IsEntireRows ? _c2 : d == null ? _c1 : Math.Min(_c2, Math.Max(_c1, d.End.Column - 1)); } }

        public IRange this[int row, int column] { get { return new CellRange(_sheet, _r1 + row, _c1 + column, _r1 + row, _c1 + column); } }
        public IRange this[int row1, int column1, int row2, int column2] { get { return new CellRange(_sheet, _r1 + row1, _c1 + column1, _r1 + row2, _c1 + column2); } }

        public IRange this[string address]
        {
            get
            {
                var a = new ExcelAddress(address.Replace("$", ""));
                int r1 = a.Start.Row - 1, c1 = a.Start.Column - 1, r2 = a.End.Row - 1, c2 = a.End.Column - 1;
                return new CellRange(_sheet, _r1 + r1, _c1 + c1, Math.Min(_r1 + r2, Worksheet.MaxRow), Math.Min(_c1 + c2, Worksheet.MaxColumn));
            }
        }

        public IRange Cells { get { return new CellRange(_sheet, _r1, _c1, _r2, _c2); } }
        public IRange Range { get { return Cells; } }
        public IRange Rows { get { return new CellRange(_sheet, _r1, _c1, _r2, _c2, Kind.Rows); } }
        public IRange Columns { get { return new CellRange(_sheet, _r1, _c1, _r2, _c2, Kind.Columns); } }
        public IRange EntireRow { get { return new CellRange(_sheet, _r1, 0, _r2, Worksheet.MaxColumn, Kind.Rows); } }
        public IRange EntireColumn { get { return new CellRange(_sheet, 0, _c1, Worksheet.MaxRow, _c2, Kind.Columns); } }
        IWorksheet IRange.Worksheet { get { return _sheet; } }
        public int Row { get { return _r1; } }
        public int Column { get { return _c1; } }
        public int RowCount { get { return _r2 - _r1 + 1; } }
        public int ColumnCount { get { return _c2 - _c1 + 1; } }
        public bool IsEntireRows { get { return _c1 == 0 && _c2 == Worksheet.MaxColumn; } }
        private bool IsEntireColumns { get { return _r1 == 0 && _r2 == Worksheet.MaxRow; } }

        public string Address
        {
            get
            {
                string first = "$" + ExcelCellAddress.GetColumnLetter(_c1 + 1) + "$" + (_r1 + 1);
                if (_r1 == _r2 && _c1 == _c2)
                    return first;
                return first + ":$" + ExcelCellAddress.GetColumnLetter(_c2 + 1) + "$" + (_r2 + 1);
            }
        }

        // The block of filled cells around this range, bounded by empty rows and columns.
        public IRange CurrentRegion
        {
            get
            {
                int r1 = _r1, c1 = _c1, r2 = Math.Min(_r2, LastRow), c2 = Math.Min(_c2, LastColumn);
                bool grown = true;
                while (grown)
                {
                    grown = false;
                    if (r1 > 0 && AnyFilled(r1 - 1, Math.Max(c1 - 1, 0), r1 - 1, c2 + 1)) { r1--; grown = true; }
                    if (AnyFilled(r2 + 1, Math.Max(c1 - 1, 0), r2 + 1, c2 + 1)) { r2++; grown = true; }
                    if (c1 > 0 && AnyFilled(Math.Max(r1 - 1, 0), c1 - 1, r2 + 1, c1 - 1)) { c1--; grown = true; }
                    if (AnyFilled(Math.Max(r1 - 1, 0), c2 + 1, r2 + 1, c2 + 1)) { c2++; grown = true; }
                }
                while (r2 > r1 && !AnyFilled(r2, c1, r2, c2)) r2--;
                while (c2 > c1 && !AnyFilled(r1, c2, r2, c2)) c2--;
                return new CellRange(_sheet, r1, c1, r2, c2);
            }
        }

        private bool AnyFilled(int r1, int c1, int r2, int c2)
        {
            for (int r = r1; r <= r2; r++)
                for (int c = c1; c <= c2; c++)
                    if (!IsEmpty(Cell(r, c)))
                        return true;
            return false;
        }

        private static bool IsEmpty(ExcelRange cell)
        {
            return string.IsNullOrEmpty(cell.Formula) && (cell.Value == null || cell.Value as string == "");
        }

        private static object Read(ExcelRange cell)
        {
            if (!string.IsNullOrEmpty(cell.Formula))
                cell.Calculate();
            object value = cell.Value;
            if (value is DateTime)
                return ((DateTime)value).ToOADate();
            if (value is string || value is bool || value == null || value is ExcelErrorValue)
                return value;
            return Convert.ToDouble(value, CultureInfo.InvariantCulture);
        }

        private static void Write(ExcelRange cell, object value)
        {
            string text = value as string;
            if (text != null && text.StartsWith("=") && text.Length > 1)
                cell.Formula = text.Substring(1);
            else
            {
                if (!string.IsNullOrEmpty(cell.Formula))
                    cell.Formula = null;
                cell.Value = value is DBNull ? null : value;
            }
        }

        public object Value
        {
            get
            {
                if (_r1 == _r2 && _c1 == _c2)
                    return Read(Cell(_r1, _c1));
                var values = new object[RowCount, ColumnCount];
                for (int r = 0; r < RowCount; r++)
                    for (int c = 0; c < ColumnCount; c++)
                        values[r, c] = Read(Cell(_r1 + r, _c1 + c));
                return values;
            }
            set
            {
                var values = value as object[,];
                for (int r = _r1; r <= LastRow; r++)
                    for (int c = _c1; c <= LastColumn; c++)
                        Write(Cell(r, c), values == null ? value : values[r - _r1, c - _c1]);
            }
        }

        public string Formula
        {
            get
            {
                var cell = Cell(_r1, _c1);
                if (!string.IsNullOrEmpty(cell.Formula))
                    return "=" + cell.Formula;
                return Convert.ToString(cell.Value, CultureInfo.CurrentCulture) ?? "";
            }
            set { Entry = value; }
        }

        public string Entry
        {
            get { return Formula; }
            set
            {
                double number;
                if (string.IsNullOrEmpty(value))
                    Write(Cell(_r1, _c1), null);
                else if (!value.StartsWith("=") && double.TryParse(value, NumberStyles.Float, CultureInfo.CurrentCulture, out number))
                    Write(Cell(_r1, _c1), number);
                else
                    Write(Cell(_r1, _c1), value);
            }
        }

        public string Text
        {
            get
            {
                var cell = Cell(_r1, _c1);
                if (!string.IsNullOrEmpty(cell.Formula))
                    cell.Calculate();
                return cell.Text ?? "";
            }
        }

        public ValueType ValueType
        {
            get
            {
                object value = Read(Cell(_r1, _c1));
                if (value == null || value as string == "") return ValueType.Empty;
                if (value is double) return ValueType.Number;
                if (value is bool) return ValueType.Logical;
                if (value is ExcelErrorValue) return ValueType.Error;
                return ValueType.Text;
            }
        }

        public string NumberFormat { get { return Excel.Style.Numberformat.Format; } set { Excel.Style.Numberformat.Format = value; } }

        public HAlign HorizontalAlignment
        {
            get { return (HAlign)(int)Excel.Style.HorizontalAlignment; }
            set
            {
                Excel.Style.HorizontalAlignment = value == HAlign.Left ? ExcelHorizontalAlignment.Left : value == HAlign.Center ? ExcelHorizontalAlignment.Center
                    : value == HAlign.Right ? ExcelHorizontalAlignment.Right : ExcelHorizontalAlignment.General;
            }
        }

        public int IndentLevel { get { return Excel.Style.Indent; } set { Excel.Style.Indent = value; } }
        public int Orientation { get { return Excel.Style.TextRotation; } set { Excel.Style.TextRotation = value; } }

        public double RowHeight
        {
            get { return Sheet.Row(_r1 + 1).Height; }
            set { for (int r = _r1; r <= LastRow; r++) Sheet.Row(r + 1).Height = value; }
        }
        public bool Locked { get { return Excel.Style.Locked; } set { Excel.Style.Locked = value; } }
        public bool WrapText { get { return Excel.Style.WrapText; } set { Excel.Style.WrapText = value; } }

        // Rows for a row range or a range spanning every column; columns otherwise.
        private bool ActsOnRows { get { return _kind == Kind.Rows || (_kind == Kind.Cells && IsEntireRows); } }

        public bool Hidden
        {
            get { return ActsOnRows ? Sheet.Row(_r1 + 1).Hidden : Sheet.Column(_c1 + 1).Hidden; }
            set
            {
                if (ActsOnRows)
                    for (int r = _r1; r <= LastRow; r++) Sheet.Row(r + 1).Hidden = value;
                else
                    for (int c = _c1; c <= LastColumn; c++) Sheet.Column(c + 1).Hidden = value;
            }
        }

        public double ColumnWidth
        {
            get { return Sheet.Column(_c1 + 1).Width; }
            set { for (int c = _c1; c <= LastColumn; c++) Sheet.Column(c + 1).Width = value; }
        }

        public IFont Font { get { return this; } }
        public IBorders Borders { get { return this; } }
        public IValidation Validation { get { return this; } }

        bool IFont.Bold { get { return Excel.Style.Font.Bold; } set { Excel.Style.Font.Bold = value; } }
        bool IFont.Italic { get { return Excel.Style.Font.Italic; } set { Excel.Style.Font.Italic = value; } }

        Color IFont.Color
        {
            get { string rgb = Excel.Style.Font.Color.Rgb; return string.IsNullOrEmpty(rgb) ? Colors.Black : Color.From(System.Drawing.Color.FromArgb(int.Parse(rgb, NumberStyles.HexNumber))); }
            set { Excel.Style.Font.Color.SetColor(value.ToDrawing()); }
        }

        int IFont.ColorIndex { get { return Excel.Style.Font.Color.Indexed; } set { Excel.Style.Font.Color.Indexed = value; } }

        private Color _borderColor = Colors.Black;
        private BorderWeight _borderWeight = BorderWeight.Thin;

        Color IBorders.Color { get { return _borderColor; } set { _borderColor = value; ApplyBorders(); } }
        BorderWeight IBorders.Weight { get { return _borderWeight; } set { _borderWeight = value; ApplyBorders(); } }

        private void ApplyBorders()
        {
            var style = _borderWeight == BorderWeight.Thick ? ExcelBorderStyle.Thick : ExcelBorderStyle.Thin;
            Excel.Style.Border.BorderAround(style, _borderColor.ToDrawing());
        }

        void IValidation.Add(ValidationType type, ValidationAlertStyle alertStyle, ValidationOperator validationOperator, string formula1, string formula2)
        {
            ((IValidation)this).Delete();
            // Input only: any value is allowed; the validation carries the input message.
            if (type == ValidationType.InputOnly)
            {
                Sheet.DataValidations.AddAnyValidation(Excel.Address);
                return;
            }
            var list = Sheet.DataValidations.AddListValidation(Excel.Address);
            list.ErrorStyle = alertStyle == ValidationAlertStyle.Stop ? ExcelDataValidationWarningStyle.stop : ExcelDataValidationWarningStyle.information;
            list.ShowErrorMessage = true;
            if (formula1.StartsWith("="))
                list.Formula.ExcelFormula = formula1.Substring(1);
            else
                foreach (string item in formula1.Split(','))
                    list.Formula.Values.Add(item);
        }

        // The prompt shown when a cell of the range is selected.
        string IValidation.InputMessage
        {
            get { var v = Sheet.DataValidations.FirstOrDefault(x => x.Address.Address == Excel.Address); return v == null ? null : v.Prompt; }
            set
            {
                var v = Sheet.DataValidations.FirstOrDefault(x => x.Address.Address == Excel.Address) ?? Sheet.DataValidations.AddAnyValidation(Excel.Address);
                v.Prompt = value;
                v.ShowInputMessage = !string.IsNullOrEmpty(value);
            }
        }

        void IValidation.Delete()
        {
            foreach (var validation in Sheet.DataValidations.Where(v => v.Address.Address == Excel.Address).ToList())
                Sheet.DataValidations.Remove(validation);
        }

        public void Activate() { _sheet.Select(); }
        public void Select() { _sheet.Select(); }

        public void Clear()
        {
            if (Sheet.Dimension != null)
                Sheet.Cells[_r1 + 1, _c1 + 1, LastRow + 1, LastColumn + 1].Clear();
        }

        public void ClearContents()
        {
            for (int r = _r1; r <= LastRow; r++)
                for (int c = _c1; c <= LastColumn; c++)
                    Write(Cell(r, c), null);
        }

        public void ClearOutline()
        {
            for (int r = _r1; r <= LastRow; r++) Sheet.Row(r + 1).OutlineLevel = 0;
            for (int c = _c1; c <= LastColumn; c++) Sheet.Column(c + 1).OutlineLevel = 0;
        }

        public void Group()
        {
            if (ActsOnRows)
                for (int r = _r1; r <= _r2 && r <= LastRow; r++) Sheet.Row(r + 1).OutlineLevel++;
            else
                for (int c = _c1; c <= LastColumn; c++) Sheet.Column(c + 1).OutlineLevel++;
        }

        public void Merge() { Excel.Merge = true; }

        public void AutoFit()
        {
            if (_kind == Kind.Rows)
                return;   // Row heights follow their content when the file is opened.
            Sheet.Cells[Math.Min(_r1, LastRow) + 1, _c1 + 1, LastRow + 1, LastColumn + 1].AutoFitColumns();
        }

        public void AutoFilter() { Excel.AutoFilter = true; }

        public void Insert()
        {
            if (ActsOnRows || (!IsEntireColumns && ColumnCount > RowCount))
                Sheet.InsertRow(_r1 + 1, RowCount);
            else
                Sheet.InsertColumn(_c1 + 1, ColumnCount);
        }

        public void Delete() { Delete(IsEntireRows || _kind == Kind.Rows ? DeleteShiftDirection.Up : DeleteShiftDirection.Left); }

        public void Delete(DeleteShiftDirection shift)
        {
            if (IsEntireColumns || _kind == Kind.Columns)
                Sheet.DeleteColumn(_c1 + 1, ColumnCount);
            else if (IsEntireRows || _kind == Kind.Rows)
                Sheet.DeleteRow(_r1 + 1, RowCount);
            else
            {
                int lastRow = Math.Max(LastRow, Sheet.Dimension == null ? 0 : Sheet.Dimension.End.Row - 1);
                int lastCol = Sheet.Dimension == null ? 0 : Sheet.Dimension.End.Column - 1;
                if (shift == DeleteShiftDirection.Left)
                {
                    for (int r = _r1; r <= _r2 && r <= lastRow; r++)
                        for (int c = _c1; c <= lastCol; c++)
                            MoveCell(r, c + ColumnCount, r, c, c + ColumnCount > lastCol);
                }
                else
                {
                    for (int c = _c1; c <= _c2 && c <= lastCol; c++)
                        for (int r = _r1; r <= lastRow; r++)
                            MoveCell(r + RowCount, c, r, c, r + RowCount > lastRow);
                }
            }
        }

        private void MoveCell(int fromRow, int fromCol, int toRow, int toCol, bool beyondData)
        {
            if (beyondData)
                Cell(toRow, toCol).Clear();
            else
                Cell(fromRow, fromCol).Copy(Cell(toRow, toCol));
        }

        public void Copy(IRange destination)
        {
            var target = (CellRange)destination;
            var source = Sheet.Cells[_r1 + 1, _c1 + 1, LastRow + 1, LastColumn + 1];
            source.Copy(target.Sheet.Cells[target._r1 + 1, target._c1 + 1]);
        }

        /// <summary>Copies the values (the only paste type callers use); blank source cells leave the target alone when skipBlanks.</summary>
        public void Copy(IRange destination, PasteType pasteType, PasteOperation pasteOperation, bool skipBlanks, bool transpose)
        {
            var target = (CellRange)destination;
            for (int r = 0; r < RowCount; r++)
                for (int c = 0; c < ColumnCount; c++)
                {
                    object value = Read(Cell(_r1 + r, _c1 + c));
                    if (skipBlanks && (value == null || value as string == ""))
                        continue;
                    Write(target.Cell(target._r1 + (transpose ? c : r), target._c1 + (transpose ? r : c)), value);
                }
        }

        public IRange Find(object what, IRange after, FindLookIn lookIn, LookAt lookAt, SearchOrder searchOrder, SearchDirection searchDirection, bool matchCase)
        {
            string wanted = Convert.ToString(what, CultureInfo.CurrentCulture);
            var comparison = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            var cells = new List<Tuple<int, int>>();
            if (searchOrder == SearchOrder.ByRows)
            {
                for (int r = _r1; r <= LastRow; r++)
                    for (int c = _c1; c <= LastColumn; c++) cells.Add(Tuple.Create(r, c));
            }
            else
            {
                for (int c = _c1; c <= LastColumn; c++)
                    for (int r = _r1; r <= LastRow; r++) cells.Add(Tuple.Create(r, c));
            }
            if (searchDirection == SearchDirection.Previous)
                cells.Reverse();
            if (after != null)
            {
                // The search starts after the given cell and wraps around.
                int start = cells.FindIndex(t => t.Item1 == after.Row && t.Item2 == after.Column);
                if (start >= 0)
                    cells = cells.Skip(start + 1).Concat(cells.Take(start + 1)).ToList();
            }
            foreach (var t in cells)
            {
                var cell = Cell(t.Item1, t.Item2);
                string text = lookIn == FindLookIn.Formulas && !string.IsNullOrEmpty(cell.Formula) ? "=" + cell.Formula : ((CellRange)this[t.Item1 - _r1, t.Item2 - _c1]).Text;
                bool found = lookAt == LookAt.Whole ? string.Equals(text, wanted, comparison) : text.IndexOf(wanted, comparison) >= 0;
                if (found)
                    return new CellRange(_sheet, t.Item1, t.Item2, t.Item1, t.Item2);
            }
            return null;
        }

        public void CopyFromDataTable(DataTable dataTable, SetDataFlags flags)
        {
            int row = _r1;
            if ((flags & SetDataFlags.NoColumnHeaders) == 0)
            {
                for (int c = 0; c < dataTable.Columns.Count; c++)
                    Cell(row, _c1 + c).Value = dataTable.Columns[c].ColumnName;
                row++;
            }
            foreach (DataRow dataRow in dataTable.Rows)
            {
                if (dataRow.RowState == DataRowState.Deleted)
                    continue;
                for (int c = 0; c < dataTable.Columns.Count; c++)
                {
                    object value = dataRow[c];
                    if (value is DBNull) value = null;
                    else if (value is DateTime) { Cell(row, _c1 + c).Style.Numberformat.Format = "m/d/yyyy"; }
                    else if (value is Guid || value is TimeSpan) value = value.ToString();
                    else if (value is byte[]) value = null;
                    Cell(row, _c1 + c).Value = value;
                }
                row++;
            }
        }

        public DataTable GetDataTable(GetDataFlags flags)
        {
            var table = new DataTable(_sheet.Name);
            int lastRow = LastRow, lastCol = LastColumn;
            bool header = (flags & GetDataFlags.NoColumnHeaders) == 0;
            bool asText = (flags & (GetDataFlags.FormattedText | GetDataFlags.AllText)) != 0;
            int firstDataRow = header ? _r1 + 1 : _r1;
            for (int c = _c1; c <= lastCol; c++)
            {
                string name = header ? Cell(_r1, c).Text : "";
                if (string.IsNullOrEmpty(name))
                    name = "Column" + (c - _c1 + 1);
                string unique = name;
                for (int n = 1; table.Columns.Contains(unique); n++)
                    unique = name + n;
                Type type = typeof(string);
                if (!asText)
                {
                    var values = Enumerable.Range(firstDataRow, Math.Max(0, lastRow - firstDataRow + 1)).Select(r => Read(Cell(r, c))).Where(v => v != null).ToList();
                    if (values.Count > 0 && values.All(v => v is double)) type = typeof(double);
                    else if (values.Count > 0 && values.All(v => v is bool)) type = typeof(bool);
                    else if (values.Count > 0 && !values.All(v => v is string)) type = typeof(object);
                }
                table.Columns.Add(unique, type);
            }
            for (int r = firstDataRow; r <= lastRow; r++)
            {
                var dataRow = table.NewRow();
                for (int c = _c1; c <= lastCol; c++)
                {
                    object value = asText ? (object)((CellRange)this[r - _r1, c - _c1]).Text : Read(Cell(r, c));
                    dataRow[c - _c1] = value ?? DBNull.Value;
                }
                table.Rows.Add(dataRow);
            }
            return table;
        }

        public DataSet GetDataSet(GetDataFlags flags)
        {
            var dataSet = new DataSet();
            dataSet.Tables.Add(GetDataTable(flags));
            return dataSet;
        }

        public IEnumerator GetEnumerator()
        {
            for (int r = _r1; r <= LastRow; r++)
                for (int c = _c1; c <= LastColumn; c++)
                    yield return new CellRange(_sheet, r, c, r, c);
        }

        public override bool Equals(object obj)
        {
            var other = obj as CellRange;
            return other != null && other._sheet == _sheet && other._r1 == _r1 && other._c1 == _c1 && other._r2 == _r2 && other._c2 == _c2;
        }

        public override int GetHashCode() { return (_r1 * 397 ^ _c1) * 397 ^ (_r2 * 31 + _c2); }
    }
}

// Namespaces the callers import; no member of them is called.
namespace SpreadsheetGear.Charting { public interface IChart { } }
namespace SpreadsheetGear.Shapes { public interface IShapes { } }

namespace SpreadsheetGear.Data
{
    [Flags]
    public enum SetDataFlags { None = 0, NoColumnHeaders = 1 }

    [Flags]
    public enum GetDataFlags { None = 0, NoColumnHeaders = 1, FormattedText = 2, AllText = 4 }
}
