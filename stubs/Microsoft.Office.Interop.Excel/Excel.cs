// Stand-in for the Excel application behind the interop types (not served; Excel is a host program): an
// application object holding workbooks that are real .xlsx files read and written through EPPlus 4.5.3.3.
// Reached by `new Application()`; ApplicationClass carries Excel's ProgId and class id for CreateObject.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.Office.Core;
using OfficeOpenXml;
using OfficeOpenXml.Drawing.Chart;
using OfficeOpenXml.Style;

namespace Microsoft.Office.Interop.Excel
{
    [ComVisible(true), ProgId("Excel.Application"), Guid("00024500-0000-0000-C000-000000000046")]
    public class ApplicationClass : Application, Workbooks
    {
        private readonly List<XlWorkbook> _books = new List<XlWorkbook>();
        private XlWorkbook _active;
        private int _created;
        private readonly CommandBars _commandBars = new CommandBars();

        internal XlRange CutRange { get; set; }

        public Workbooks Workbooks { get { return this; } }
        public Workbook ActiveWorkbook { get { return _active != null && _books.Contains(_active) ? _active : _books.LastOrDefault(); } }
        public dynamic ActiveSheet { get { var book = (XlWorkbook)ActiveWorkbook; return book == null ? null : book.ActiveSheet; } }
        public Range ActiveCell { get { var sheet = (XlWorksheet)ActiveSheet; return sheet == null ? null : sheet.ActiveCell ?? sheet.Cells[1, 1]; } }
        public Sheets Worksheets { get { return ActiveWorkbook == null ? null : ActiveWorkbook.Worksheets; } }
        public bool ScreenUpdating { get; set; } = true;
        public bool DisplayAlerts { get; set; } = true;
        public bool Visible { get; set; }
        public bool UseSystemSeparators { get; set; } = true;
        public string DecimalSeparator { get; set; } = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        public dynamic StatusBar { get; set; }
        public XlFileFormat DefaultSaveFormat { get; set; } = XlFileFormat.xlOpenXMLWorkbook;
        public CommandBars CommandBars { get { return _commandBars; } }
        public event AppEvents_WorkbookActivateEventHandler WorkbookActivate;
        public event AppEvents_WorkbookBeforeCloseEventHandler WorkbookBeforeClose;
        public event AppEvents_SheetChangeEventHandler SheetChange;

        internal void Changed(XlWorksheet sheet, Range target)
        {
            try { SheetChange?.Invoke(sheet, target); }
            catch (Exception) { }
        }

        // Raises WorkbookBeforeClose; true when a handler cancels the close. Excel ignores a handler's failure.
        internal bool BeforeClose(XlWorkbook book)
        {
            bool cancel = false;
            try { WorkbookBeforeClose?.Invoke(book, ref cancel); }
            catch (Exception) { }
            return cancel;
        }

        public void Quit()
        {
            foreach (var book in _books.ToList())
                book.Close(false);
        }

        internal void Activate(XlWorkbook book) { if (_active == book) return; _active = book; WorkbookActivate?.Invoke(book); }
        internal void Remove(XlWorkbook book) { _books.Remove(book); }

        // Workbooks
        public IEnumerator GetEnumerator() { return _books.ToList().GetEnumerator(); }

        public Workbook Add(object Template = null)
        {
            var package = new ExcelPackage();
            package.Workbook.Worksheets.Add("Sheet1");
            return AddBook(new XlWorkbook(this, package, "Book" + (++_created), null));
        }

        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null, object Password = null,
            object WriteResPassword = null, object IgnoreReadOnlyRecommended = null, object Origin = null, object Delimiter = null,
            object Editable = null, object Notify = null, object Converter = null, object AddToMru = null, object Local = null, object CorruptLoad = null)
        {
            string path = System.IO.Path.GetFullPath(Filename);
            var package = new ExcelPackage();
            using (var stream = File.OpenRead(path))
                package.Load(stream);
            return AddBook(new XlWorkbook(this, package, System.IO.Path.GetFileName(path), path));
        }

        private Workbook AddBook(XlWorkbook book)
        {
            _books.Add(book);
            Activate(book);
            return book;
        }
    }

    internal static class Variant
    {
        // An argument left out by the caller reaches us as Type.Missing (or null).
        public static bool IsMissing(object value) { return value == null || value is Missing; }
    }

    public class XlWorkbook : Workbook, Sheets
    {
        private readonly ApplicationClass _app;
        private readonly Dictionary<ExcelWorksheet, XlWorksheet> _sheets = new Dictionary<ExcelWorksheet, XlWorksheet>();
        private XlWorksheet _activeSheet;

        internal XlWorkbook(ApplicationClass app, ExcelPackage package, string name, string fullName)
        {
            _app = app;
            Package = package;
            Name = name;
            FullName = fullName ?? name;
        }

        internal ApplicationClass App { get { return _app; } }
        internal ExcelPackage Package { get; private set; }
        public string Name { get; private set; }
        internal string FullName { get; private set; }
        public Names Names { get { return new XlNames(this); } }
        public Sheets Worksheets { get { return this; } }

        public dynamic ActiveSheet
        {
            get
            {
                if (_activeSheet == null || !Package.Workbook.Worksheets.Contains(_activeSheet.Sheet))
                    _activeSheet = Package.Workbook.Worksheets.Count == 0 ? null : Wrap(Package.Workbook.Worksheets.First());
                return _activeSheet;
            }
        }

        internal XlWorksheet Wrap(ExcelWorksheet sheet)
        {
            XlWorksheet wrapper;
            if (!_sheets.TryGetValue(sheet, out wrapper))
                _sheets[sheet] = wrapper = new XlWorksheet(this, sheet);
            return wrapper;
        }

        internal void Activate(XlWorksheet sheet) { _activeSheet = sheet; _app.Activate(this); }
        public void Activate() { _app.Activate(this); }
        public void Save() { SaveAs(FullName); }

        public void SaveAs(object Filename = null, object FileFormat = null, object Password = null, object WriteResPassword = null,
            object ReadOnlyRecommended = null, object CreateBackup = null, XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange,
            object ConflictResolution = null, object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null, object Local = null)
        {
            string path = System.IO.Path.GetFullPath(Variant.IsMissing(Filename) ? FullName : (string)Filename);
            byte[] bytes = Package.GetAsByteArray();
            File.WriteAllBytes(path, bytes);
            // EPPlus closes a package once it has written it: go on with the saved copy, as Excel does.
            string active = _activeSheet == null ? null : _activeSheet.Name;
            Package = new ExcelPackage(new MemoryStream(bytes));
            _sheets.Clear();
            _activeSheet = active == null ? null : Wrap(Package.Workbook.Worksheets[active]);
            FullName = path;
            Name = System.IO.Path.GetFileName(path);
        }

        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            if (_app.BeforeClose(this)) return;
            if (!Variant.IsMissing(SaveChanges) && Convert.ToBoolean(SaveChanges))
                SaveAs(Variant.IsMissing(Filename) ? FullName : Filename);
            _app.Remove(this);
            Package.Dispose();
        }

        // Sheets
        int Sheets.Count { get { return Package.Workbook.Worksheets.Count; } }

        dynamic Sheets.this[object Index]
        {
            get
            {
                var sheets = Package.Workbook.Worksheets;
                var sheet = Index is string ? sheets.FirstOrDefault(s => string.Equals(s.Name, (string)Index, StringComparison.OrdinalIgnoreCase))
                    : sheets.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
                if (sheet == null)
                    throw new COMException("Invalid index.", unchecked((int)0x8002000B));
                return Wrap(sheet);
            }
        }

        // A new sheet goes before the given sheet, after the given sheet, or before the active one; it becomes active.
        public dynamic Add(object Before = null, object After = null, object Count = null, object Type = null)
        {
            var sheets = Package.Workbook.Worksheets;
            int n = sheets.Count + 1;
            while (sheets.Any(s => string.Equals(s.Name, "Sheet" + n, StringComparison.OrdinalIgnoreCase)))
                n++;
            var sheet = sheets.Add("Sheet" + n);
            if (!Variant.IsMissing(After))
                sheets.MoveAfter(sheet.Name, ((XlWorksheet)After).Name);
            else if (!Variant.IsMissing(Before))
                sheets.MoveBefore(sheet.Name, ((XlWorksheet)Before).Name);
            else if (ActiveSheet != null && ((XlWorksheet)ActiveSheet).Sheet != sheet)
                sheets.MoveBefore(sheet.Name, ((XlWorksheet)ActiveSheet).Name);
            var wrapper = Wrap(sheet);
            Activate(wrapper);
            return wrapper;
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return Package.Workbook.Worksheets.Select(s => (Worksheet)Wrap(s)).ToList().GetEnumerator();
        }
    }

    public class XlNames : Names
    {
        private readonly XlWorkbook _book;
        internal XlNames(XlWorkbook book) { _book = book; }
        private ExcelNamedRangeCollection Items { get { return _book.Package.Workbook.Names; } }
        public int Count { get { return Items.Count; } }
        public IEnumerator GetEnumerator() { return Items.Select(n => (Name)new XlName(_book, n)).ToList().GetEnumerator(); }

        // By one-based position or by name.
        public Name Item(object Index = null, object IndexLocal = null, object RefersTo = null)
        {
            var named = Index is string ? (Items.ContainsKey((string)Index) ? Items[(string)Index] : null) : Items.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
            return named == null ? null : new XlName(_book, named);
        }
    }

    public class XlName : Name
    {
        private readonly XlWorkbook _book;
        private readonly ExcelNamedRange _named;
        internal XlName(XlWorkbook book, ExcelNamedRange named) { _book = book; _named = named; }
        public string Name { get { return _named.Name; } }
        public void Delete() { _book.Package.Workbook.Names.Remove(_named.Name); }
    }

    public class XlWorksheet : Worksheet, ChartObjects
    {
        internal const int MaxRow = 1048576, MaxColumn = 16384;
        private readonly XlWorkbook _book;

        internal XlWorksheet(XlWorkbook book, ExcelWorksheet sheet) { _book = book; Sheet = sheet; }

        internal ExcelWorksheet Sheet { get; private set; }
        internal ApplicationClass App { get { return _book.App; } }
        // The sheet's active cell: the first cell of the range last selected on it (A1 until then).
        internal Range ActiveCell { get; set; }
        public string Name { get { return Sheet.Name; } set { Sheet.Name = value; } }

        public XlSheetVisibility Visible
        {
            get { return Sheet.Hidden == eWorkSheetHidden.Visible ? XlSheetVisibility.xlSheetVisible : Sheet.Hidden == eWorkSheetHidden.Hidden ? XlSheetVisibility.xlSheetHidden : XlSheetVisibility.xlSheetVeryHidden; }
            set { Sheet.Hidden = value == XlSheetVisibility.xlSheetVisible ? eWorkSheetHidden.Visible : value == XlSheetVisibility.xlSheetHidden ? eWorkSheetHidden.Hidden : eWorkSheetHidden.VeryHidden; }
        }

        public Range Cells { get { return new XlRange(this, 1, 1, MaxRow, MaxColumn); } }
        public Range Range { get { return Cells; } }
        public Range Columns { get { return new XlRange(this, 1, 1, MaxRow, MaxColumn, XlRange.Kind.Columns); } }
        public Range Rows { get { return new XlRange(this, 1, 1, MaxRow, MaxColumn, XlRange.Kind.Rows); } }

        public Range UsedRange
        {
            get
            {
                var dim = Sheet.Dimension;
                return dim == null ? new XlRange(this, 1, 1, 1, 1) : new XlRange(this, dim.Start.Row, dim.Start.Column, dim.End.Row, dim.End.Column);
            }
        }

        public Range get_Range(object Cell1, object Cell2 = null) { return Cells[Cell1, Cell2]; }
        public void Select(object Replace = null) { _book.Activate(this); }
        public void Activate() { _book.Activate(this); }
        public void Delete() { _book.Package.Workbook.Worksheets.Delete(Sheet); }

        public dynamic ChartObjects(object Index = null) { return this; }

        int ChartObjects.Count { get { return Sheet.Drawings.Count; } }
        IEnumerator IEnumerable.GetEnumerator() { return Sheet.Drawings.ToList().GetEnumerator(); }

        ChartObject ChartObjects.Add(double Left, double Top, double Width, double Height)
        {
            return new XlChart(this, "Chart " + (Sheet.Drawings.Count + 1), Left, Top, Width, Height);
        }
    }

    // A chart placed on a sheet; the EPPlus chart is made again whenever its type or source data change.
    public class XlChart : ChartObject, Chart, ChartTitle
    {
        private readonly XlWorksheet _sheet;
        private readonly string _name;
        private readonly double _left, _top, _width, _height;
        private XlChartType _type = XlChartType.xlColumnClustered;
        private XlRange _source;
        private bool _hasTitle;
        private string _title;

        internal XlChart(XlWorksheet sheet, string name, double left, double top, double width, double height)
        {
            _sheet = sheet; _name = name; _left = left; _top = top; _width = width; _height = height;
        }

        public Chart Chart { get { return this; } }
        public XlChartType ChartType { get { return _type; } set { _type = value; Draw(); } }
        public bool HasTitle { get { return _hasTitle; } set { _hasTitle = value; Draw(); } }
        public ChartTitle ChartTitle { get { return this; } }
        public string Text { get { return _title; } set { _title = value; Draw(); } }
        public void SetSourceData(Range Source, object PlotBy = null) { _source = (XlRange)Source; Draw(); }

        private void Draw()
        {
            var drawings = _sheet.Sheet.Drawings;
            if (drawings[_name] != null)
                drawings.Remove(_name);
            var type = _type == XlChartType.xlBarStacked ? eChartType.BarStacked : eChartType.ColumnClustered;
            var chart = drawings.AddChart(_name, type);
            chart.SetPosition((int)_top, (int)_left);
            chart.SetSize((int)_width, (int)_height);
            if (_hasTitle && _title != null)
                chart.Title.Text = _title;
            if (_source == null)
                return;
            // The first row names the series and the first column holds the categories, as in Excel.
            var sheet = _source.Sheet;
            int r1 = _source.Row, c1 = _source.Column, r2 = _source.LastRow, c2 = _source.LastColumn;
            bool labels = c2 > c1;
            int firstSeries = labels ? c1 + 1 : c1;
            for (int c = firstSeries; c <= c2; c++)
            {
                var values = sheet.Cells[r1 + 1, c, Math.Max(r1 + 1, r2), c];
                var categories = labels ? sheet.Cells[r1 + 1, c1, Math.Max(r1 + 1, r2), c1] : values;
                var series = chart.Series.Add(values.FullAddressAbsolute, categories.FullAddressAbsolute);
                series.Header = sheet.Cells[r1, c].Text;
            }
        }
    }

    // The font, fill and borders of a range. Colors are OLE colors, as in Excel. They are reached late-bound
    // too, so each member is public on its class.
    public class XlFont : Font
    {
        private readonly ExcelStyle _style;
        internal XlFont(ExcelStyle style) { _style = style; }
        public dynamic Bold { get { return _style.Font.Bold; } set { _style.Font.Bold = (bool)value; } }
        public dynamic Color { get { return Ole.To(_style.Font.Color.Rgb); } set { _style.Font.Color.SetColor(Ole.From(value)); } }
        public dynamic ColorIndex { get { return _style.Font.Color.Indexed; } set { _style.Font.Color.Indexed = Convert.ToInt32(value); } }
    }

    public class XlInterior : Interior
    {
        private readonly ExcelStyle _style;
        internal XlInterior(ExcelStyle style) { _style = style; }

        public dynamic Color
        {
            get { return Ole.To(_style.Fill.BackgroundColor.Rgb); }
            set { _style.Fill.PatternType = ExcelFillStyle.Solid; _style.Fill.BackgroundColor.SetColor(Ole.From(value)); }
        }

        // Color index 0 or less clears the fill.
        public dynamic ColorIndex
        {
            get { return _style.Fill.BackgroundColor.Indexed; }
            set
            {
                if (Convert.ToInt32(value) <= 0) _style.Fill.PatternType = ExcelFillStyle.None;
                else { _style.Fill.PatternType = ExcelFillStyle.Solid; _style.Fill.BackgroundColor.Indexed = Convert.ToInt32(value); }
            }
        }
    }

    public class XlBorders : Borders
    {
        private readonly ExcelStyle _style;
        private System.Drawing.Color _color = System.Drawing.Color.Black;
        private XlLineStyle _lineStyle = XlLineStyle.xlLineStyleNone;
        internal XlBorders(ExcelStyle style) { _style = style; }
        public dynamic Color { get { return System.Drawing.ColorTranslator.ToOle(_color); } set { _color = Ole.From(value); Draw(); } }
        public dynamic LineStyle { get { return _lineStyle; } set { _lineStyle = (XlLineStyle)Convert.ToInt32(value); Draw(); } }

        // Excel's weights: 1 hairline, 2 thin, -4138 medium, 4 thick.
        public dynamic Weight { get { return _weight; } set { _weight = Convert.ToInt32(value); Draw(); } }
        private int _weight = 2;

        private void Draw()
        {
            var style = _lineStyle != XlLineStyle.xlContinuous ? ExcelBorderStyle.None : _weight == 1 ? ExcelBorderStyle.Hair
                : _weight == 4 ? ExcelBorderStyle.Thick : _weight == -4138 ? ExcelBorderStyle.Medium : ExcelBorderStyle.Thin;
            foreach (var item in new[] { _style.Border.Top, _style.Border.Bottom, _style.Border.Left, _style.Border.Right })
            {
                item.Style = style;
                if (style != ExcelBorderStyle.None)
                    item.Color.SetColor(_color);
            }
        }
    }

    internal static class Ole
    {
        public static int To(string argb) { return string.IsNullOrEmpty(argb) ? 0 : System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(int.Parse(argb, NumberStyles.HexNumber))); }
        public static System.Drawing.Color From(object ole) { return System.Drawing.ColorTranslator.FromOle(Convert.ToInt32(ole)); }
    }

    public class XlRange : Range
    {
        internal enum Kind { Cells, Rows, Columns }
        private readonly XlWorksheet _sheet;
        private readonly int _r1, _c1, _r2, _c2;
        private readonly Kind _kind;

        internal XlRange(XlWorksheet sheet, int r1, int c1, int r2, int c2, Kind kind = Kind.Cells)
        {
            _sheet = sheet;
            _r1 = Math.Min(r1, r2); _r2 = Math.Max(r1, r2);
            _c1 = Math.Min(c1, c2); _c2 = Math.Max(c1, c2);
            _kind = kind;
        }

        internal ExcelWorksheet Sheet { get { return _sheet.Sheet; } }
        private ExcelRange Excel { get { return Sheet.Cells[_r1, _c1, LastRow, LastColumn]; } }
        private bool WholeColumns { get { return _r1 == 1 && _r2 == XlWorksheet.MaxRow; } }
        private bool WholeRows { get { return _c1 == 1 && _c2 == XlWorksheet.MaxColumn; } }

        // Ranges that run to the sheet's last row or column are bounded by the sheet's used area.
        internal int LastRow { get { var d = Sheet.Dimension; return _r2 != XlWorksheet.MaxRow ? _r2 : d == null ? _r1 : Math.Max(_r1, Math.Min(_r2, d.End.Row)); } }
        internal int LastColumn { get { var d = Sheet.Dimension; return _c2 != XlWorksheet.MaxColumn ? _c2 : d == null ? _c1 : Math.Max(_c1, Math.Min(_c2, d.End.Column)); } }

        public Worksheet Worksheet { get { return _sheet; } }
        public Range Cells { get { return new XlRange(_sheet, _r1, _c1, _r2, _c2); } }
        public Range Columns { get { return new XlRange(_sheet, _r1, _c1, _r2, _c2, Kind.Columns); } }
        public Range Rows { get { return new XlRange(_sheet, _r1, _c1, _r2, _c2, Kind.Rows); } }
        public Range EntireRow { get { return new XlRange(_sheet, _r1, 1, _r2, XlWorksheet.MaxColumn, Kind.Rows); } }
        public Range EntireColumn { get { return new XlRange(_sheet, 1, _c1, XlWorksheet.MaxRow, _c2, Kind.Columns); } }
        public int Row { get { return _r1; } }
        public int Column { get { return _c1; } }

        public int Count
        {
            get { return _kind == Kind.Columns ? _c2 - _c1 + 1 : _kind == Kind.Rows ? _r2 - _r1 + 1 : (_r2 - _r1 + 1) * (_c2 - _c1 + 1); }
        }

        // Item(row, column) is relative to this range and one-based; two ranges or addresses give the range
        // spanning them; a single index counts columns of a column range, rows of a row range, cells otherwise.
        public dynamic this[object RowIndex = null, object ColumnIndex = null]
        {
            get { return At(RowIndex, ColumnIndex); }
            set { At(RowIndex, ColumnIndex).Value = value; }
        }

        private XlRange At(object first, object second)
        {
            if (first is XlRange || first is string)
            {
                var a = Corner(first);
                var b = Variant.IsMissing(second) ? a : Corner(second);
                return new XlRange(_sheet, Math.Min(a._r1, b._r1), Math.Min(a._c1, b._c1), Math.Max(a._r2, b._r2), Math.Max(a._c2, b._c2));
            }
            int index = Convert.ToInt32(first);
            if (Variant.IsMissing(second))
            {
                if (_kind == Kind.Columns)
                    return new XlRange(_sheet, _r1, _c1 + index - 1, _r2, _c1 + index - 1, Kind.Columns);
                if (_kind == Kind.Rows)
                    return new XlRange(_sheet, _r1 + index - 1, _c1, _r1 + index - 1, _c2, Kind.Rows);
                int width = _c2 - _c1 + 1;
                return Cell(_r1 + (index - 1) / width, _c1 + (index - 1) % width);
            }
            return Cell(_r1 + index - 1, _c1 + Convert.ToInt32(second) - 1);
        }

        private XlRange Corner(object corner)
        {
            var range = corner as XlRange;
            if (range != null)
                return range;
            var address = new ExcelAddress(((string)corner).Replace("$", ""));
            return new XlRange(_sheet, address.Start.Row, address.Start.Column, Math.Min(address.End.Row, XlWorksheet.MaxRow), Math.Min(address.End.Column, XlWorksheet.MaxColumn));
        }

        private XlRange Cell(int row, int column) { return new XlRange(_sheet, row, column, row, column); }

        private static object Read(ExcelRange cell, bool asValue2)
        {
            if (!string.IsNullOrEmpty(cell.Formula))
                cell.Calculate();
            object value = cell.Value;
            if (value == null || value is string || value is bool || value is ExcelErrorValue)
                return value;
            if (value is DateTime)
                return asValue2 ? ((DateTime)value).ToOADate() : value;
            return Convert.ToDouble(value, CultureInfo.InvariantCulture);
        }

        private static void Write(ExcelRange cell, object value)
        {
            string text = value as string;
            if (text != null && text.Length > 1 && text.StartsWith("="))
                cell.Formula = text.Substring(1);
            else
            {
                if (!string.IsNullOrEmpty(cell.Formula))
                    cell.Formula = null;
                cell.Value = value is DBNull || value is Missing ? null : value;
            }
        }

        // A single cell gives its value; a block gives a one-based two-dimensional array, as Excel does.
        private object ReadAll(bool asValue2)
        {
            if (_r1 == _r2 && _c1 == _c2)
                return Read(Sheet.Cells[_r1, _c1], asValue2);
            int rows = LastRow - _r1 + 1, columns = LastColumn - _c1 + 1;
            var values = (object[,])Array.CreateInstance(typeof(object), new[] { rows, columns }, new[] { 1, 1 });
            for (int r = 1; r <= rows; r++)
                for (int c = 1; c <= columns; c++)
                    values[r, c] = Read(Sheet.Cells[_r1 + r - 1, _c1 + c - 1], asValue2);
            return values;
        }

        // Excel raises SheetChange after each write, the add-ins' own writes too.
        private void WriteAll(object value)
        {
            WriteCells(value);
            _sheet.App.Changed(_sheet, this);
        }

        private void WriteCells(object value)
        {
            var values = value as Array;
            if (values != null && values.Rank == 2)
            {
                int rowBase = values.GetLowerBound(0), colBase = values.GetLowerBound(1);
                int rows = Math.Min(_r2 - _r1 + 1, values.GetLength(0)), columns = Math.Min(_c2 - _c1 + 1, values.GetLength(1));
                for (int r = 0; r < rows; r++)
                    for (int c = 0; c < columns; c++)
                        Write(Sheet.Cells[_r1 + r, _c1 + c], values.GetValue(rowBase + r, colBase + c));
                return;
            }
            if (values != null && values.Rank == 1 && !(value is byte[]))
            {
                for (int c = 0; c < Math.Min(_c2 - _c1 + 1, values.Length); c++)
                    Write(Sheet.Cells[_r1, _c1 + c], values.GetValue(values.GetLowerBound(0) + c));
                return;
            }
            for (int r = _r1; r <= LastRow; r++)
                for (int c = _c1; c <= LastColumn; c++)
                    Write(Sheet.Cells[r, c], value);
        }

        public dynamic Value { get { return ReadAll(false); } set { WriteAll(value); } }
        public dynamic value { get { return ReadAll(false); } set { WriteAll(value); } }
        public dynamic Value2 { get { return ReadAll(true); } set { WriteAll(value); } }
        public void set_Value(object RangeValueDataType = null, object value = null) { WriteAll(value); }

        public dynamic Text
        {
            get
            {
                var cell = Sheet.Cells[_r1, _c1];
                if (!string.IsNullOrEmpty(cell.Formula))
                    cell.Calculate();
                return cell.Text ?? "";
            }
        }

        public dynamic Formula
        {
            get
            {
                var cell = Sheet.Cells[_r1, _c1];
                return string.IsNullOrEmpty(cell.Formula) ? Convert.ToString(cell.Value, CultureInfo.CurrentCulture) ?? "" : "=" + cell.Formula;
            }
            set { WriteAll(value); }
        }

        // Naming a range defines a workbook name that refers to it.
        public dynamic Name { set { Sheet.Workbook.Names.Add(Convert.ToString(value), Excel); } }

        public dynamic NumberFormat { get { return Excel.Style.Numberformat.Format; } set { Excel.Style.Numberformat.Format = (string)value; } }
        // Style: Excel's built-in "Percent" and "Currency" cell styles, as their number formats.
        public dynamic Style
        {
            get { return Excel.Style.Numberformat.Format == "0%" ? "Percent" : Excel.Style.Numberformat.Format == "#,##0.00" ? "Currency" : "Normal"; }
            set { Excel.Style.Numberformat.Format = (string)value == "Percent" ? "0%" : (string)value == "Currency" ? "#,##0.00" : "General"; }
        }
        public dynamic WrapText { get { return Excel.Style.WrapText; } set { Excel.Style.WrapText = (bool)value; } }

        public dynamic ColumnWidth
        {
            get { return Sheet.Column(_c1).Width; }
            set { for (int c = _c1; c <= LastColumn; c++) Sheet.Column(c).Width = Convert.ToDouble(value); }
        }

        public Font Font { get { return new XlFont(Excel.Style); } }
        public Interior Interior { get { return new XlInterior(Excel.Style); } }
        public Borders Borders { get { return new XlBorders(Excel.Style); } }

        // End(direction): the edge of the filled block next to this cell, as Ctrl+arrow moves.
        public Range get_End(XlDirection Direction)
        {
            int dr = Direction == XlDirection.xlDown ? 1 : Direction == XlDirection.xlUp ? -1 : 0;
            int dc = Direction == XlDirection.xlToRight ? 1 : Direction == XlDirection.xlToLeft ? -1 : 0;
            int row = _r1, col = _c1;
            Func<int, int, bool> inside = (r, c) => r >= 1 && r <= XlWorksheet.MaxRow && c >= 1 && c <= XlWorksheet.MaxColumn;
            Func<int, int, bool> filled = (r, c) => !IsEmpty(Sheet.Cells[r, c]);
            var dim = Sheet.Dimension;
            int lastRow = dim == null ? 1 : dim.End.Row, lastCol = dim == null ? 1 : dim.End.Column;
            if (filled(row, col) && inside(row + dr, col + dc) && filled(row + dr, col + dc))
            {
                while (inside(row + dr, col + dc) && filled(row + dr, col + dc)) { row += dr; col += dc; }
            }
            else
            {
                row += dr; col += dc;
                while (inside(row, col) && !filled(row, col))
                {
                    if ((dr > 0 && row > lastRow) || (dc > 0 && col > lastCol))
                    {
                        row = dr > 0 ? XlWorksheet.MaxRow : row;
                        col = dc > 0 ? XlWorksheet.MaxColumn : col;
                        break;
                    }
                    row += dr; col += dc;
                }
                row = Math.Max(1, Math.Min(row, XlWorksheet.MaxRow));
                col = Math.Max(1, Math.Min(col, XlWorksheet.MaxColumn));
            }
            return Cell(row, col);
        }

        public Range End(XlDirection Direction) { return get_End(Direction); }

        private static bool IsEmpty(ExcelRange cell) { return string.IsNullOrEmpty(cell.Formula) && (cell.Value == null || cell.Value as string == ""); }

        // Find: '*' and '?' are wildcards; the search starts after After (or the first cell) and wraps around.
        public Range Find(object What, object After = null, object LookIn = null, object LookAt = null, object SearchOrder = null,
            XlSearchDirection SearchDirection = XlSearchDirection.xlNext, object MatchCase = null, object MatchByte = null, object SearchFormat = null)
        {
            string pattern = Regex.Escape(Convert.ToString(What, CultureInfo.CurrentCulture)).Replace(@"\*", ".*").Replace(@"\?", ".");
            bool whole = !Variant.IsMissing(LookAt) && (XlLookAt)Convert.ToInt32(LookAt) == XlLookAt.xlWhole;
            bool formulas = Variant.IsMissing(LookIn) || (XlFindLookIn)Convert.ToInt32(LookIn) == XlFindLookIn.xlFormulas;
            bool byColumns = !Variant.IsMissing(SearchOrder) && (XlSearchOrder)Convert.ToInt32(SearchOrder) == XlSearchOrder.xlByColumns;
            var options = !Variant.IsMissing(MatchCase) && Convert.ToBoolean(MatchCase) ? RegexOptions.None : RegexOptions.IgnoreCase;
            var regex = new Regex(whole ? "^" + pattern + "$" : pattern, options | RegexOptions.Singleline);
            var cells = new List<Tuple<int, int>>();
            if (byColumns)
                for (int c = _c1; c <= LastColumn; c++) for (int r = _r1; r <= LastRow; r++) cells.Add(Tuple.Create(r, c));
            else
                for (int r = _r1; r <= LastRow; r++) for (int c = _c1; c <= LastColumn; c++) cells.Add(Tuple.Create(r, c));
            var after = Variant.IsMissing(After) ? Cell(_r1, _c1) : (XlRange)After;
            int start = cells.FindIndex(t => t.Item1 == after._r1 && t.Item2 == after._c1);
            if (SearchDirection == XlSearchDirection.xlPrevious)
            {
                cells.Reverse();
                start = start < 0 ? -1 : cells.Count - 1 - start;
            }
            cells = cells.Skip(start + 1).Concat(cells.Take(start + 1)).ToList();
            foreach (var t in cells)
            {
                var cell = Sheet.Cells[t.Item1, t.Item2];
                if (IsEmpty(cell))
                    continue;
                string text = formulas && !string.IsNullOrEmpty(cell.Formula) ? "=" + cell.Formula : Convert.ToString(Read(cell, false), CultureInfo.CurrentCulture);
                if (regex.IsMatch(text))
                    return Cell(t.Item1, t.Item2);
            }
            return null;
        }

        public dynamic Clear()
        {
            if (Sheet.Dimension != null)
                Excel.Clear();
            return true;
        }

        public dynamic ClearContents()
        {
            for (int r = _r1; r <= LastRow; r++)
                for (int c = _c1; c <= LastColumn; c++)
                    Write(Sheet.Cells[r, c], null);
            return true;
        }

        public dynamic ClearFormats()
        {
            Excel.StyleID = 0;
            return true;
        }

        public dynamic AutoFit()
        {
            if (_kind != Kind.Rows && Sheet.Dimension != null)
                Sheet.Cells[Math.Min(_r1, LastRow), _c1, LastRow, LastColumn].AutoFitColumns();
            return true;
        }

        private bool ActsOnColumns(object shift, XlInsertShiftDirection toColumns)
        {
            if (_kind == Kind.Columns || WholeColumns) return true;
            if (_kind == Kind.Rows || WholeRows) return false;
            return !Variant.IsMissing(shift) && Convert.ToInt32(shift) == (int)toColumns;
        }

        public dynamic Delete(object Shift = null)
        {
            if (ActsOnColumns(Shift, (XlInsertShiftDirection)(int)XlDeleteShiftDirection.xlShiftToLeft))
                Sheet.DeleteColumn(_c1, _c2 - _c1 + 1);
            else
                Sheet.DeleteRow(_r1, _r2 - _r1 + 1);
            return true;
        }

        // Insert: new columns or rows before this range; after Cut() the cut cells are moved here instead.
        public dynamic Insert(object Shift = null, object CopyOrigin = null)
        {
            var cut = _sheet.App.CutRange;
            bool columns = ActsOnColumns(Shift, XlInsertShiftDirection.xlShiftToRight);
            int count = columns ? (cut != null ? cut._c2 - cut._c1 + 1 : _c2 - _c1 + 1) : (cut != null ? cut._r2 - cut._r1 + 1 : _r2 - _r1 + 1);
            if (columns) Sheet.InsertColumn(_c1, count); else Sheet.InsertRow(_r1, count);
            if (cut != null && cut.Sheet == Sheet)
            {
                _sheet.App.CutRange = null;
                int from = columns ? (cut._c1 >= _c1 ? cut._c1 + count : cut._c1) : (cut._r1 >= _r1 ? cut._r1 + count : cut._r1);
                if (columns)
                {
                    Sheet.Cells[1, from, Math.Max(1, LastRowOfSheet), from + count - 1].Copy(Sheet.Cells[1, _c1]);
                    Sheet.DeleteColumn(from, count);
                }
                else
                {
                    Sheet.Cells[from, 1, from + count - 1, Math.Max(1, LastColumnOfSheet)].Copy(Sheet.Cells[_r1, 1]);
                    Sheet.DeleteRow(from, count);
                }
            }
            return true;
        }

        private int LastRowOfSheet { get { return Sheet.Dimension == null ? 1 : Sheet.Dimension.End.Row; } }
        private int LastColumnOfSheet { get { return Sheet.Dimension == null ? 1 : Sheet.Dimension.End.Column; } }

        public dynamic Cut(object Destination = null)
        {
            if (Variant.IsMissing(Destination))
            {
                _sheet.App.CutRange = this;
                return true;
            }
            var target = (XlRange)Destination;
            Excel.Copy(target.Sheet.Cells[target._r1, target._c1]);
            ClearContents();
            return true;
        }

        public dynamic Select() { _sheet.ActiveCell = Cell(_r1, _c1); _sheet.Activate(); return true; }
        public dynamic Activate() { return Select(); }

        public IEnumerator GetEnumerator()
        {
            if (_kind == Kind.Columns)
                for (int c = _c1; c <= LastColumn; c++) yield return new XlRange(_sheet, _r1, c, _r2, c, Kind.Columns);
            else if (_kind == Kind.Rows)
                for (int r = _r1; r <= LastRow; r++) yield return new XlRange(_sheet, r, _c1, r, _c2, Kind.Rows);
            else
                for (int r = _r1; r <= LastRow; r++)
                    for (int c = _c1; c <= LastColumn; c++) yield return Cell(r, c);
        }
    }
}
