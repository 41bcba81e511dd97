// Stand-in for Excel's interop types (Microsoft.Office.Interop.Excel), not served: the interfaces and
// constants the suite calls, shaped so the callers compile unchanged. Values typed VARIANT in Excel are
// dynamic here, as embedded interop types give them to C#. Parts 003 and 037 keep their own embedded copies
// of a few of these interfaces; this assembly plays the interop library they were embedded from.
using System;
using System.Collections;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
    public delegate void AppEvents_WorkbookActivateEventHandler(Workbook Wb);
    public delegate void AppEvents_WorkbookBeforeCloseEventHandler(Workbook Wb, ref bool Cancel);
    public delegate void AppEvents_SheetChangeEventHandler(object Sh, Range Target);

    public enum XlDirection { xlDown = -4121, xlToLeft = -4159, xlToRight = -4161, xlUp = -4162 }
    public enum XlSheetVisibility { xlSheetVisible = -1, xlSheetHidden = 0, xlSheetVeryHidden = 2 }
    public enum XlSearchDirection { xlNext = 1, xlPrevious = 2 }
    public enum XlSearchOrder { xlByRows = 1, xlByColumns = 2 }
    public enum XlLookAt { xlWhole = 1, xlPart = 2 }
    public enum XlFindLookIn { xlFormulas = -4123, xlValues = -4163 }
    public enum XlSaveAsAccessMode { xlNoChange = 1 }
    public enum XlFileFormat { xlOpenXMLWorkbook = 51 }
    public enum XlWBATemplate { xlWBATWorksheet = -4167 }
    public enum XlInsertShiftDirection { xlShiftToRight = -4161 }
    public enum XlDeleteShiftDirection { xlShiftToLeft = -4159 }
    public enum XlInsertFormatOrigin { xlFormatFromRightOrBelow = 1 }
    public enum XlLineStyle { xlContinuous = 1, xlLineStyleNone = -4142 }
    public enum XlChartType { xlColumnClustered = 51, xlBarStacked = 58 }

    [ComImport, Guid("000208D5-0000-0000-C000-000000000046"), CoClass(typeof(ApplicationClass))]
    public interface Application
    {
        event AppEvents_WorkbookActivateEventHandler WorkbookActivate;
        event AppEvents_WorkbookBeforeCloseEventHandler WorkbookBeforeClose;
        event AppEvents_SheetChangeEventHandler SheetChange;
        Workbooks Workbooks { get; }
        Workbook ActiveWorkbook { get; }
        dynamic ActiveSheet { get; }
        Range ActiveCell { get; }
        Sheets Worksheets { get; }
        bool ScreenUpdating { get; set; }
        bool DisplayAlerts { get; set; }
        bool Visible { get; set; }
        bool UseSystemSeparators { get; set; }
        string DecimalSeparator { get; set; }
        dynamic StatusBar { get; set; }
        XlFileFormat DefaultSaveFormat { get; set; }
        CommandBars CommandBars { get; }
        void Quit();
    }

    public interface Workbooks : IEnumerable
    {
        Workbook Add(object Template = null);
        Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null, object Password = null,
            object WriteResPassword = null, object IgnoreReadOnlyRecommended = null, object Origin = null, object Delimiter = null,
            object Editable = null, object Notify = null, object Converter = null, object AddToMru = null, object Local = null,
            object CorruptLoad = null);
    }

    public interface _Workbook
    {
        string Name { get; }
        Names Names { get; }
        Sheets Worksheets { get; }
        dynamic ActiveSheet { get; }
        void Activate();
        void Save();
        void SaveAs(object Filename = null, object FileFormat = null, object Password = null, object WriteResPassword = null,
            object ReadOnlyRecommended = null, object CreateBackup = null, XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange,
            object ConflictResolution = null, object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null,
            object Local = null);
        void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null);
    }

    public interface Workbook : _Workbook { }

    public interface Sheets : IEnumerable
    {
        int Count { get; }
        dynamic this[object Index] { get; }
        dynamic Add(object Before = null, object After = null, object Count = null, object Type = null);
    }

    public interface _Worksheet
    {
        string Name { get; set; }
        XlSheetVisibility Visible { get; set; }
        Range Cells { get; }
        Range Columns { get; }
        Range Rows { get; }
        Range UsedRange { get; }
        // Range[Cell1, Cell2]: the property's indexer takes two corner cells or an address.
        Range Range { get; }
        Range get_Range(object Cell1, object Cell2 = null);
        void Select(object Replace = null);
        void Activate();
        void Delete();
        dynamic ChartObjects(object Index = null);
    }

    public interface Worksheet : _Worksheet { }

    public interface Range : IEnumerable
    {
        dynamic this[object RowIndex = null, object ColumnIndex = null] { get; set; }
        Worksheet Worksheet { get; }
        Range Cells { get; }
        Range Columns { get; }
        Range Rows { get; }
        Range EntireRow { get; }
        Range EntireColumn { get; }
        int Row { get; }
        int Column { get; }
        int Count { get; }
        dynamic Value { get; set; }
        dynamic Value2 { get; set; }
        void set_Value(object RangeValueDataType = null, object value = null);
        dynamic Text { get; }
        dynamic Formula { get; set; }
        dynamic Name { set; }
        dynamic NumberFormat { get; set; }
        dynamic Style { get; set; }
        dynamic WrapText { get; set; }
        dynamic ColumnWidth { get; set; }
        Font Font { get; }
        Interior Interior { get; }
        Borders Borders { get; }
        Range get_End(XlDirection Direction);
        Range Find(object What, object After = null, object LookIn = null, object LookAt = null, object SearchOrder = null,
            XlSearchDirection SearchDirection = XlSearchDirection.xlNext, object MatchCase = null, object MatchByte = null, object SearchFormat = null);
        dynamic Clear();
        dynamic ClearContents();
        dynamic ClearFormats();
        dynamic AutoFit();
        dynamic Delete(object Shift = null);
        dynamic Insert(object Shift = null, object CopyOrigin = null);
        dynamic Cut(object Destination = null);
        dynamic Select();
        dynamic Activate();
    }

    public interface Font
    {
        dynamic Bold { get; set; }
        dynamic Color { get; set; }
        dynamic ColorIndex { get; set; }
    }

    public interface Interior
    {
        dynamic Color { get; set; }
        dynamic ColorIndex { get; set; }
    }

    public interface Borders
    {
        dynamic Color { get; set; }
        dynamic LineStyle { get; set; }
        dynamic Weight { get; set; }
    }

    public interface Names : IEnumerable
    {
        int Count { get; }
        Name Item(object Index = null, object IndexLocal = null, object RefersTo = null);
    }

    public interface Name
    {
        string Name { get; }
        void Delete();
    }

    public interface ChartObjects : IEnumerable
    {
        int Count { get; }
        ChartObject Add(double Left, double Top, double Width, double Height);
    }

    public interface ChartObject
    {
        Chart Chart { get; }
    }

    public interface Chart
    {
        XlChartType ChartType { get; set; }
        bool HasTitle { get; set; }
        ChartTitle ChartTitle { get; }
        void SetSourceData(Range Source, object PlotBy = null);
    }

    public interface ChartTitle
    {
        string Text { get; set; }
    }
}
