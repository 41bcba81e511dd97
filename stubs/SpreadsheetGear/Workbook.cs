// Stand-in for the SpreadsheetGear workbook engine (not served): workbook sets, workbooks, worksheets,
// defined names and window settings, with the members this suite calls. Workbooks are real .xlsx files
// (.csv files are read too) through EPPlus 4.5.3.3. Rows and columns are zero-based, as the callers expect.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using OfficeOpenXml;
using SpreadsheetGear.Data;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("SpreadsheetGear2023.Windows.WPF")]

namespace SpreadsheetGear
{
    public enum FileFormat { OpenXMLWorkbook, Excel8 }
    public enum SheetVisibility { Visible, Hidden, VeryHidden }
    public enum SummaryRow { Above, Below }

    public static class Factory
    {
        public static IWorkbookSet GetWorkbookSet() { return new WorkbookSet(CultureInfo.CurrentCulture); }
        public static IWorkbookSet GetWorkbookSet(CultureInfo culture) { return new WorkbookSet(culture); }
        public static IWorkbook GetWorkbook() { return GetWorkbookSet().Workbooks.Add(); }
        public static IWorkbook GetWorkbook(CultureInfo culture) { return GetWorkbookSet(culture).Workbooks.Add(); }
        public static IWorkbook GetWorkbook(string fileName) { return GetWorkbookSet().Workbooks.Open(fileName); }
        public static IWorkbook GetWorkbook(string fileName, CultureInfo culture) { return GetWorkbookSet(culture).Workbooks.Open(fileName); }
    }

    public interface IWorkbookSet
    {
        IWorkbooks Workbooks { get; }
    }

    public interface IWorkbooks : IEnumerable
    {
        IWorkbook Add();
        IWorkbook Open(string fileName);
    }

    public interface IWorkbook
    {
        IWorksheets Worksheets { get; }
        IWorksheet ActiveWorksheet { get; }
        INames Names { get; }
        IWorkbookSet WorkbookSet { get; }
        string Name { get; }
        void SaveAs(string fileName, FileFormat fileFormat);
        void Close();
        DataSet GetDataSet(GetDataFlags flags);
    }

    public interface ISheet
    {
        string Name { get; set; }
        SheetVisibility Visible { get; set; }
        IWorkbook Workbook { get; }
        void Select();
        void Delete();
        ISheet CopyAfter(ISheet sheet);
    }

    public interface IWorksheets : IEnumerable
    {
        IWorksheet this[int index] { get; }
        IWorksheet this[string name] { get; }
        int Count { get; }
        IWorksheet Add();
    }

    public interface IWorksheet : ISheet
    {
        IRange Cells { get; }
        IRange Range { get; }
        IRange UsedRange { get; }
        bool ProtectContents { get; set; }
        IWorksheetWindowInfo WindowInfo { get; }
        IAutoFilter AutoFilter { get; }
        IOutline Outline { get; }
        bool AutoFilterMode { get; set; }
        object EvaluateValue(string formula);
    }

    public interface IWorksheetWindowInfo
    {
        IPanes Panes { get; }
        bool FreezePanes { get; set; }
        int ScrollRow { get; set; }
        int ScrollColumn { get; set; }
        int SplitRows { get; set; }
        int SplitColumns { get; set; }
    }

    public interface IAutoFilter { void ShowAllData(); }

    // Frozen rows and columns split the window into two or four panes, each with its own scroll position.
    public interface IPanes { int Count { get; } IPane this[int index] { get; } }
    public interface IPane { int ScrollRow { get; set; } int ScrollColumn { get; set; } }

    internal class Pane : IPane
    {
        public int ScrollRow { get; set; }
        public int ScrollColumn { get; set; }
    }

    public interface IOutline { SummaryRow SummaryRow { get; set; } }

    public interface INames : IEnumerable
    {
        IName Add(string name, string refersTo);
        IName this[string name] { get; }
        int Count { get; }
    }

    public interface IName
    {
        string Name { get; }
        IRange RefersToRange { get; }
        void Delete();
    }

    internal class WorkbookSet : IWorkbookSet, IWorkbooks
    {
        private readonly List<Workbook> _books = new List<Workbook>();
        private int _created;
        public WorkbookSet(CultureInfo culture) { Culture = culture; }
        public CultureInfo Culture { get; private set; }
        public IWorkbooks Workbooks { get { return this; } }
        public IEnumerator GetEnumerator() { return _books.GetEnumerator(); }
        internal void Remove(Workbook book) { _books.Remove(book); if (Active == book) Active = _books.LastOrDefault(); }

        // The workbook a view shows: the last one added, opened or shown.
        internal Workbook Active { get; set; }

        public IWorkbook Add()
        {
            var package = new ExcelPackage();
            package.Workbook.Worksheets.Add("Sheet1");
            var book = new Workbook(this, package, "Book" + (++_created));
            _books.Add(book);
            return Active = book;
        }

        public IWorkbook Open(string fileName)
        {
            string path = Path.GetFullPath(fileName);
            ExcelPackage package;
            if (string.Equals(Path.GetExtension(path), ".csv", StringComparison.OrdinalIgnoreCase))
            {
                package = new ExcelPackage();
                ReadCsv(package.Workbook.Worksheets.Add(Path.GetFileNameWithoutExtension(path)), path);
            }
            else
            {
                package = new ExcelPackage();
                using (var stream = File.OpenRead(path))
                    package.Load(stream);
            }
            var book = new Workbook(this, package, Path.GetFileName(path));
            _books.Add(book);
            return Active = book;
        }

        private void ReadCsv(ExcelWorksheet sheet, string path)
        {
            string[] lines = File.ReadAllLines(path);
            for (int row = 0; row < lines.Length; row++)
            {
                List<string> fields = SplitCsvLine(lines[row]);
                for (int col = 0; col < fields.Count; col++)
                {
                    double number;
                    string field = fields[col];
                    if (field.Length == 0)
                        continue;
                    if (double.TryParse(field, NumberStyles.Float, Culture, out number))
                        sheet.Cells[row + 1, col + 1].Value = number;
                    else
                        sheet.Cells[row + 1, col + 1].Value = field;
                }
            }
        }

        private static List<string> SplitCsvLine(string line)
        {
            var fields = new List<string>();
            var field = new StringBuilder();
            bool quoted = false;
            for (int i = 0; i < line.Length; i++)
            {
                char c = line[i];
                if (quoted)
                {
                    if (c == '"' && i + 1 < line.Length && line[i + 1] == '"') { field.Append('"'); i++; }
                    else if (c == '"') quoted = false;
                    else field.Append(c);
                }
                else if (c == '"') quoted = true;
                else if (c == ',') { fields.Add(field.ToString()); field.Clear(); }
                else field.Append(c);
            }
            fields.Add(field.ToString());
            return fields;
        }
    }

    internal class Workbook : IWorkbook, IWorksheets
    {
        private readonly WorkbookSet _set;
        private readonly Dictionary<ExcelWorksheet, Worksheet> _sheets = new Dictionary<ExcelWorksheet, Worksheet>();
        private Worksheet _active;

        public Workbook(WorkbookSet set, ExcelPackage package, string name)
        {
            _set = set;
            Package = package;
            Name = name;
        }

        internal ExcelPackage Package { get; private set; }
        public string Name { get; private set; }
        public IWorkbookSet WorkbookSet { get { return _set; } }
        public IWorksheets Worksheets { get { return this; } }
        public INames Names { get { return new NameList(this); } }

        public IWorksheet ActiveWorksheet
        {
            get
            {
                if (_active == null || !Package.Workbook.Worksheets.Contains(_active.Sheet))
                    _active = Package.Workbook.Worksheets.Count == 0 ? null : Wrap(Package.Workbook.Worksheets.First());
                return _active;
            }
        }

        internal void Activate(Worksheet sheet) { _active = sheet; }

        internal Worksheet Wrap(ExcelWorksheet sheet)
        {
            Worksheet wrapper;
            if (!_sheets.TryGetValue(sheet, out wrapper))
                _sheets[sheet] = wrapper = new Worksheet(this, sheet);
            return wrapper;
        }

        // IWorksheets
        public IWorksheet this[int index]
        {
            get { return index >= 0 && index < Count ? Wrap(Package.Workbook.Worksheets.ElementAt(index)) : null; }
        }

        IWorksheet IWorksheets.this[string name]
        {
            get
            {
                var sheet = Package.Workbook.Worksheets.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
                return sheet == null ? null : Wrap(sheet);
            }
        }

        public int Count { get { return Package.Workbook.Worksheets.Count; } }

        public IWorksheet Add()
        {
            int n = Count + 1;
            while (Package.Workbook.Worksheets.Any(s => string.Equals(s.Name, "Sheet" + n, StringComparison.OrdinalIgnoreCase)))
                n++;
            var sheet = Wrap(Package.Workbook.Worksheets.Add("Sheet" + n));
            _active = sheet;
            return sheet;
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return Package.Workbook.Worksheets.Select(s => (IWorksheet)Wrap(s)).ToList().GetEnumerator();
        }

        // IWorkbook
        // Every workbook format is written as an Open XML package, whatever the file's extension.
        public void SaveAs(string fileName, FileFormat fileFormat)
        {
            string path = Path.GetFullPath(fileName);
            File.WriteAllBytes(path, Package.GetAsByteArray());
            Name = Path.GetFileName(path);
        }

        public void Close()
        {
            _set.Remove(this);
            Package.Dispose();
        }

        public DataSet GetDataSet(GetDataFlags flags)
        {
            var dataSet = new DataSet();
            foreach (IWorksheet sheet in Worksheets)
            {
                DataTable table = sheet.UsedRange.GetDataTable(flags);
                table.TableName = sheet.Name;
                dataSet.Tables.Add(table);
            }
            return dataSet;
        }
    }

    internal class NameList : INames
    {
        private readonly Workbook _book;
        public NameList(Workbook book) { _book = book; }
        private ExcelNamedRangeCollection Names { get { return _book.Package.Workbook.Names; } }
        public int Count { get { return Names.Count; } }
        public IName this[string name] { get { return Names.ContainsKey(name) ? new DefinedName(_book, Names[name]) : null; } }

        public IName Add(string name, string refersTo)
        {
            string reference = refersTo.TrimStart('=');
            int bang = reference.LastIndexOf('!');
            var sheet = _book.Package.Workbook.Worksheets[reference.Substring(0, bang).Trim('\'')];
            return new DefinedName(_book, Names.Add(name, sheet.Cells[reference.Substring(bang + 1).Replace("$", "")]));
        }

        public IEnumerator GetEnumerator() { return Names.Select(n => (IName)new DefinedName(_book, n)).ToList().GetEnumerator(); }
    }

    internal class DefinedName : IName
    {
        private readonly Workbook _book;
        private readonly ExcelNamedRange _named;
        public DefinedName(Workbook book, ExcelNamedRange named) { _book = book; _named = named; }
        public string Name { get { return _named.Name; } }

        public IRange RefersToRange
        {
            get
            {
                var sheet = _book.Wrap(_named.Worksheet);
                return new CellRange(sheet, _named.Start.Row - 1, _named.Start.Column - 1, _named.End.Row - 1, _named.End.Column - 1);
            }
        }

        public void Delete() { _book.Package.Workbook.Names.Remove(_named.Name); }
    }

    internal class Worksheet : IWorksheet, IWorksheetWindowInfo, IAutoFilter, IOutline, IPanes
    {
        private readonly Pane[] _panes = { new Pane(), new Pane(), new Pane(), new Pane() };
        internal const int MaxRow = 1048575, MaxColumn = 16383;
        private readonly Workbook _book;
        private bool _freeze;
        private int _splitRows, _splitColumns;

        public Worksheet(Workbook book, ExcelWorksheet sheet) { _book = book; Sheet = sheet; }

        internal ExcelWorksheet Sheet { get; private set; }
        public IWorkbook Workbook { get { return _book; } }
        public string Name { get { return Sheet.Name; } set { Sheet.Name = value; } }
        public IRange Cells { get { return new CellRange(this, 0, 0, MaxRow, MaxColumn); } }
        public IRange Range { get { return Cells; } }

        public IRange UsedRange
        {
            get
            {
                var dim = Sheet.Dimension;
                return dim == null ? new CellRange(this, 0, 0, 0, 0) : new CellRange(this, dim.Start.Row - 1, dim.Start.Column - 1, dim.End.Row - 1, dim.End.Column - 1);
            }
        }

        public bool ProtectContents
        {
            get { return Sheet.Protection.IsProtected; }
            set { Sheet.Protection.IsProtected = value; }
        }

        public SheetVisibility Visible
        {
            get { return Sheet.Hidden == eWorkSheetHidden.Visible ? SheetVisibility.Visible : Sheet.Hidden == eWorkSheetHidden.Hidden ? SheetVisibility.Hidden : SheetVisibility.VeryHidden; }
            set { Sheet.Hidden = value == SheetVisibility.Visible ? eWorkSheetHidden.Visible : value == SheetVisibility.Hidden ? eWorkSheetHidden.Hidden : eWorkSheetHidden.VeryHidden; }
        }

        public void Select() { _book.Activate(this); }
        public void Delete() { _book.Package.Workbook.Worksheets.Delete(Sheet); }

        public ISheet CopyAfter(ISheet sheet)
        {
            var target = (Worksheet)sheet;
            var sheets = target._book.Package.Workbook.Worksheets;
            string name = Name;
            for (int n = 2; sheets.Any(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase)); n++)
                name = Name + " (" + n + ")";
            var copy = sheets.Add(name, Sheet);
            sheets.MoveAfter(copy.Name, target.Name);
            return target._book.Wrap(copy);
        }

        public object EvaluateValue(string formula) { return Sheet.Calculate(formula.TrimStart('=')); }

        public IWorksheetWindowInfo WindowInfo { get { return this; } }
        public IAutoFilter AutoFilter { get { return this; } }
        public IOutline Outline { get { return this; } }

        public bool FreezePanes { get { return _freeze; } set { _freeze = value; ApplyPanes(); } }
        public int ScrollRow { get { return _panes[0].ScrollRow; } set { _panes[0].ScrollRow = value; } }
        public int ScrollColumn { get { return _panes[0].ScrollColumn; } set { _panes[0].ScrollColumn = value; } }
        public IPanes Panes { get { return this; } }
        int IPanes.Count { get { return !_freeze ? 1 : _splitRows > 0 && _splitColumns > 0 ? 4 : _splitRows > 0 || _splitColumns > 0 ? 2 : 1; } }
        IPane IPanes.this[int index] { get { return _panes[index]; } }
        public int SplitRows { get { return _splitRows; } set { _splitRows = value; ApplyPanes(); } }
        public int SplitColumns { get { return _splitColumns; } set { _splitColumns = value; ApplyPanes(); } }

        private void ApplyPanes()
        {
            if (_freeze && (_splitRows > 0 || _splitColumns > 0))
                Sheet.View.FreezePanes(_splitRows + 1, _splitColumns + 1);
            else
                Sheet.View.UnFreezePanes();
        }

        // Whether the sheet has an autofilter; turning it off removes it.
        public bool AutoFilterMode
        {
            get { return Sheet.AutoFilterAddress != null; }
            set
            {
                if (!value && Sheet.AutoFilterAddress != null)
                    Sheet.Cells[Sheet.AutoFilterAddress.Address].AutoFilter = false;
                else if (value && Sheet.Dimension != null)
                    Sheet.Cells[Sheet.Dimension.Address].AutoFilter = true;
            }
        }

        public void ShowAllData()
        {
            var dim = Sheet.Dimension;
            if (dim != null)
                for (int row = dim.Start.Row; row <= dim.End.Row; row++)
                    Sheet.Row(row).Hidden = false;
        }

        public SummaryRow SummaryRow
        {
            get { return Sheet.OutLineSummaryBelow ? SummaryRow.Below : SummaryRow.Above; }
            set { Sheet.OutLineSummaryBelow = value == SummaryRow.Below; }
        }
    }
}
