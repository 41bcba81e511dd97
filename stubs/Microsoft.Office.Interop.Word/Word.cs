// Stand-in for Word's interop library and the Word application behind it (not served; Word is a host
// program): documents built through the members the suite calls are kept as paragraphs and tables and
// saved as real .docx files through DocumentFormat.OpenXml (see Docx.cs). Reached by `new Application()`.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Word
{
    public enum WdSeekView { wdSeekMainDocument = 0, wdSeekCurrentPageFooter = 10 }
    public enum WdParagraphAlignment { wdAlignParagraphLeft = 0, wdAlignParagraphCenter = 1, wdAlignParagraphRight = 2, wdAlignParagraphJustify = 3 }
    public enum WdLineSpacing { wdLineSpaceSingle = 0, wdLineSpace1pt5 = 1, wdLineSpaceDouble = 2 }
    public enum WdFieldType { wdFieldPage = 33, wdFieldNumPages = 26 }
    public enum WdColor { wdColorAutomatic = -16777216, wdColorWhite = 16777215 }
    public enum WdAutoFitBehavior { wdAutoFitFixed = 0, wdAutoFitContent = 1, wdAutoFitWindow = 2 }
    public enum WdHeadingFormat { wdHeadingFormatTrue = -1 }
    public enum WdLineStyle { wdLineStyleNone = 0, wdLineStyleSingle = 1 }
    public enum WdLineWidth { wdLineWidth050pt = 4, wdLineWidth075pt = 6 }
    public enum WdBreakType { wdPageBreak = 7 }

    [ComImport, Guid("00020970-0000-0000-C000-000000000046"), CoClass(typeof(ApplicationClass))]
    public interface Application
    {
        Documents Documents { get; }
        Window ActiveWindow { get; }
        bool Visible { get; set; }
        void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null);
    }

    [ComVisible(true), ProgId("Word.Application"), Guid("000209FF-0000-0000-C000-000000000046")]
    public class ApplicationClass : Application
    {
        private readonly Documents _documents;
        public ApplicationClass() { _documents = new Documents(this); }
        public Documents Documents { get { return _documents; } }
        public Window ActiveWindow { get { return _documents.Active == null ? null : _documents.Active.Window; } }
        public bool Visible { get; set; }
        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null) { _documents.CloseAll(); }
    }

    public class Documents : IEnumerable
    {
        private readonly List<Document> _documents = new List<Document>();
        private readonly Application _app;
        internal Documents(Application app) { _app = app; }
        internal Document Active { get { return _documents.LastOrDefault(); } }
        public int Count { get { return _documents.Count; } }
        public Document this[object Index] { get { return _documents[Convert.ToInt32(Index) - 1]; } }
        public IEnumerator GetEnumerator() { return _documents.ToList().GetEnumerator(); }

        public Document Add(object Template = null, object NewTemplate = null, object DocumentType = null, object Visible = null)
        {
            var document = new Document(_app, this);
            _documents.Add(document);
            return document;
        }

        internal void Remove(Document document) { _documents.Remove(document); }
        internal void CloseAll() { _documents.Clear(); }
    }

    // One paragraph of the body, a table cell or the footer, with the formatting given to it.
    internal class Para
    {
        public readonly List<Run> Runs = new List<Run>();
        public string Style = "Normal";
        public WdParagraphAlignment? Alignment;
        public bool? Bold;
        public float? Size, SpaceAfter;
        public string FontName;
        public WdLineSpacing? LineSpacing;
        public bool PageBreakBefore;
        public readonly List<string> Bookmarks = new List<string>();
        public bool Toc;
        public string Text { get { return string.Concat(Runs.Select(r => r.Text)); } }
    }

    internal class Run
    {
        public string Text = "";
        public string Link;
        public byte[] Image;
        public string ImageType;
        public InlineShape Shape;
        public WdFieldType? Field;
    }

    internal class TableCell
    {
        public readonly Para Para = new Para();
        public WdColor? Shading;
    }

    public class Document
    {
        private readonly Documents _owner;
        internal readonly List<object> Body = new List<object>();   // Para or Table, in order
        internal readonly Para Footer = new Para();
        internal WdLineSpacing? DefaultLineSpacing;
        internal float? DefaultSpaceAfter;

        internal Document(Application app, Documents owner)
        {
            Application = app;
            _owner = owner;
            Body.Add(new Para());
            PageSetup = new PageSetup();
            Window = new Window(this);
            Paragraphs = new Paragraphs(this, null);
            Tables = new Tables(this);
            TablesOfContents = new TablesOfContents(this);
            Bookmarks = new Bookmarks(this);
        }

        public Application Application { get; private set; }
        public PageSetup PageSetup { get; private set; }
        internal Window Window { get; private set; }
        public Paragraphs Paragraphs { get; private set; }
        public Tables Tables { get; private set; }
        public TablesOfContents TablesOfContents { get; private set; }
        public Bookmarks Bookmarks { get; private set; }
        public Range Content { get { return new Range(this, LastParagraph()); } }
        public Range Range(object Start = null, object End = null) { return Content; }

        internal Para LastParagraph()
        {
            var last = Body.LastOrDefault() as Para;
            if (last == null)
                Body.Add(last = new Para());
            return last;
        }

        // A new paragraph after the given one, taking its style; a heading is followed by Normal text.
        internal Para AddParagraphAfter(Para after)
        {
            bool keep = after != null && !after.Style.StartsWith("Heading");
            var para = new Para { Style = keep ? after.Style : "Normal", Alignment = keep ? after.Alignment : null };
            int index = after == null ? -1 : Body.IndexOf(after);
            if (index < 0)
                Body.Add(para);
            else
                Body.Insert(index + 1, para);
            return para;
        }

        internal IEnumerable<Para> AllParagraphs()
        {
            foreach (var block in Body)
            {
                if (block is Para) yield return (Para)block;
                else foreach (var cell in ((Table)block).Cells.Cast<TableCell>()) yield return cell.Para;
            }
        }

        public void SaveAs(ref object FileName) { Docx.Save(this, Path.GetFullPath((string)FileName)); }
        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null) { _owner.Remove(this); }
    }

    public class PageSetup
    {
        // Letter paper with one-inch margins, in points.
        public float PageWidth { get; set; } = 612f;
        public float PageHeight { get; set; } = 792f;
        public float LeftMargin { get; set; } = 72f;
        public float RightMargin { get; set; } = 72f;
        public float TopMargin { get; set; } = 72f;
        public float BottomMargin { get; set; } = 72f;
    }

    // A range is the paragraphs it covers (the last one is where text is added), or one table cell.
    public class Range
    {
        internal readonly Document Document;
        internal readonly List<Para> Paras;
        internal readonly TableCell Cell;
        internal readonly Table Table;

        internal Range(Document document, Para para) : this(document, new List<Para> { para }, null, null) { }

        internal Range(Document document, List<Para> paras, TableCell cell, Table table)
        {
            Document = document;
            Paras = paras;
            Cell = cell;
            Table = table;
        }

        private Para Last { get { return Paras[Paras.Count - 1]; } }

        public string Text
        {
            get { return string.Join("\r", Paras.Select(p => p.Text)) + (Cell != null ? "\r\a" : ""); }
            set
            {
                foreach (var para in Paras) para.Runs.Clear();
                Paras.RemoveRange(1, Paras.Count - 1);
                Append(value ?? "");
            }
        }

        // Text goes into the last paragraph; each "\r" or "\n" starts a new one.
        private void Append(string text)
        {
            string[] parts = text.Replace("\r\n", "\r").Replace('\n', '\r').Split('\r');
            Last.Runs.Add(new Run { Text = parts[0] });
            for (int i = 1; i < parts.Length; i++)
            {
                if (Cell != null) { Last.Runs.Add(new Run { Text = "\n" + parts[i] }); continue; }
                var para = Document.AddParagraphAfter(Last);
                para.Runs.Add(new Run { Text = parts[i] });
                Paras.Add(para);
            }
        }

        public void InsertAfter(string Text) { Append(Text); }

        public void InsertParagraphAfter()
        {
            if (Cell != null) { Last.Runs.Add(new Run { Text = "\n" }); return; }
            Paras.Add(Document.AddParagraphAfter(Last));
        }

        public void InsertBreak(object Type = null)
        {
            var para = Document.AddParagraphAfter(Last);
            para.PageBreakBefore = true;
            Paras.Add(para);
        }

        public void set_Style(ref object Style) { foreach (var para in Paras) para.Style = Convert.ToString(Style); }
        public Font Font { get { return new Font(Paras); } }
        public ParagraphFormat ParagraphFormat { get { return new ParagraphFormat(Paras); } }
        public Paragraphs Paragraphs { get { return new Paragraphs(Document, this); } }
        public Hyperlinks Hyperlinks { get { return new Hyperlinks(this); } }
        public InlineShapes InlineShapes { get { return new InlineShapes(this); } }
        public Shading Shading { get { return new Shading(this); } }
        internal void AddRun(Run run) { Last.Runs.Add(run); }
    }

    public class Font
    {
        private readonly List<Para> _paras;
        internal Font(List<Para> paras) { _paras = paras; }
        public int Bold { get { return _paras[0].Bold == true ? 1 : 0; } set { _paras.ForEach(p => p.Bold = value != 0); } }
        public float Size { get { return _paras[0].Size ?? 11f; } set { _paras.ForEach(p => p.Size = value); } }
        public string Name { get { return _paras[0].FontName; } set { _paras.ForEach(p => p.FontName = value); } }
    }

    public class ParagraphFormat
    {
        private readonly List<Para> _paras;
        internal ParagraphFormat(List<Para> paras) { _paras = paras; }
        public WdParagraphAlignment Alignment { get { return _paras[0].Alignment ?? WdParagraphAlignment.wdAlignParagraphLeft; } set { _paras.ForEach(p => p.Alignment = value); } }
        public WdLineSpacing LineSpacingRule { get { return _paras[0].LineSpacing ?? WdLineSpacing.wdLineSpaceSingle; } set { _paras.ForEach(p => p.LineSpacing = value); } }
        public float SpaceAfter { get { return _paras[0].SpaceAfter ?? 0f; } set { _paras.ForEach(p => p.SpaceAfter = value); } }
    }

    public class Paragraph
    {
        internal Paragraph(Document document, Para para) { Range = new Range(document, para); }
        public Range Range { get; private set; }
        public ParagraphFormat Format { get { return Range.ParagraphFormat; } }
        public WdParagraphAlignment Alignment { get { return Format.Alignment; } set { Format.Alignment = value; } }
    }

    public class Paragraphs : IEnumerable
    {
        private readonly Document _document;
        private readonly Range _range;
        internal Paragraphs(Document document, Range range) { _document = document; _range = range; }
        private List<Para> Items { get { return _range == null ? _document.Body.OfType<Para>().ToList() : _range.Paras; } }
        public int Count { get { return Items.Count; } }
        public Paragraph this[int Index] { get { return new Paragraph(_document, Items[Index - 1]); } }
        public Paragraph First { get { return this[1]; } }
        public Paragraph Last { get { return this[Count]; } }
        public IEnumerator GetEnumerator() { return Items.Select(p => new Paragraph(_document, p)).ToList().GetEnumerator(); }

        public WdParagraphAlignment Alignment
        {
            get { return Items[0].Alignment ?? WdParagraphAlignment.wdAlignParagraphLeft; }
            set { Items.ForEach(p => p.Alignment = value); }
        }

        // A new paragraph at the end of the document, or after the given range.
        public Paragraph Add(object Range = null)
        {
            var after = Range is Range ? ((Range)Range).Paras.Last() : _document.LastParagraph();
            Para para = after.Runs.Count == 0 && !after.PageBreakBefore && after == _document.Body.LastOrDefault() && _document.Body.Count == 1
                ? after : _document.AddParagraphAfter(after);
            return new Paragraph(_document, para);
        }
    }

    public class Hyperlinks
    {
        private readonly Range _range;
        internal Hyperlinks(Range range) { _range = range; }

        // The anchor's text becomes a link to Address: a bookmark of this document or an outside address.
        public void Add(object Anchor, ref object Address, ref object SubAddress, ref object ScreenTip, ref object TextToDisplay, ref object Target)
        {
            var anchor = (Range)Anchor;
            string address = SubAddress is string ? (string)SubAddress : Convert.ToString(Address);
            foreach (var run in anchor.Paras.SelectMany(p => p.Runs).Where(r => r.Image == null && r.Field == null))
                run.Link = address;
            if (TextToDisplay is string)
                anchor.Text = (string)TextToDisplay;
        }
    }

    public class InlineShape
    {
        public float Width { get; set; }
        public float Height { get; set; }
    }

    public class InlineShapes
    {
        private readonly Range _range;
        internal InlineShapes(Range range) { _range = range; }

        public InlineShape AddPicture(string FileName, object LinkToFile = null, object SaveWithDocument = null, object Range = null)
        {
            byte[] bytes = File.ReadAllBytes(FileName);
            using (var image = System.Drawing.Image.FromStream(new MemoryStream(bytes)))
            {
                var shape = new InlineShape { Width = image.Width * 72f / image.HorizontalResolution, Height = image.Height * 72f / image.VerticalResolution };
                string type = Path.GetExtension(FileName).TrimStart('.').ToLowerInvariant();
                _range.AddRun(new Run { Image = bytes, ImageType = type == "jpg" ? "jpeg" : type, Shape = shape });
                return shape;
            }
        }
    }

    public class Shading
    {
        private readonly Range _range;
        internal Shading(Range range) { _range = range; }

        public WdColor BackgroundPatternColor
        {
            get { return _range.Cell?.Shading ?? WdColor.wdColorAutomatic; }
            set
            {
                if (_range.Cell != null) _range.Cell.Shading = value;
                else if (_range.Table != null) foreach (TableCell cell in _range.Table.Cells) cell.Shading = value;
            }
        }
    }

    public class Bookmarks
    {
        private readonly Document _document;
        internal Bookmarks(Document document) { _document = document; }
        public int Count { get { return _document.AllParagraphs().Sum(p => p.Bookmarks.Count); } }
        public bool Exists(string Name) { return _document.AllParagraphs().Any(p => p.Bookmarks.Contains(Name)); }
        public void Add(string Name, ref object Range) { Add(Name, Range); }
        public void Add(string Name, object Range = null) { ((Range ?? _document.Content) as Range).Paras[0].Bookmarks.Add(Name); }

        // "\endofdoc" is Word's predefined bookmark at the end of the document.
        public Bookmark get_Item(ref object Index)
        {
            string name = (string)Index;
            if (name == "\\endofdoc") return new Bookmark(_document.Content);
            var para = _document.AllParagraphs().FirstOrDefault(p => p.Bookmarks.Contains(name));
            if (para == null) throw new COMException("The requested member of the collection does not exist.");
            return new Bookmark(new Range(_document, para));
        }
    }

    public class Bookmark
    {
        internal Bookmark(Range range) { Range = range; }
        public Range Range { get; private set; }
    }

    public class TableOfContents
    {
        // Word fills the table of contents when the saved file is opened (its field is marked to update).
        public void Update() { }
    }

    public class TablesOfContents
    {
        private readonly Document _document;
        private readonly List<TableOfContents> _items = new List<TableOfContents>();
        internal TablesOfContents(Document document) { _document = document; }
        public int Count { get { return _items.Count; } }
        public TableOfContents this[int Index] { get { return _items[Index - 1]; } }

        public TableOfContents Add(Range Range, object UseHeadingStyles = null, object UpperHeadingLevel = null, object LowerHeadingLevel = null,
            object UseFields = null, object TableID = null, object RightAlignPageNumbers = null, object IncludePageNumbers = null)
        {
            var para = _document.AddParagraphAfter(Range.Paras.Last());
            para.Toc = true;
            _document.AddParagraphAfter(para);
            var toc = new TableOfContents();
            _items.Add(toc);
            return toc;
        }
    }

    public class Table
    {
        internal readonly Document Document;
        internal readonly TableCell[,] Cells;
        internal readonly float?[] Widths;
        internal readonly bool[] HeadingRows;
        internal string StyleName;
        internal WdAutoFitBehavior Fit = WdAutoFitBehavior.wdAutoFitContent;

        internal Table(Document document, int rows, int columns)
        {
            Document = document;
            Cells = new TableCell[rows, columns];
            for (int r = 0; r < rows; r++)
                for (int c = 0; c < columns; c++)
                    Cells[r, c] = new TableCell();
            Widths = new float?[columns];
            HeadingRows = new bool[rows];
            Rows = new Rows(this);
            Columns = new Columns(this);
            Borders = new Borders();
        }

        public Rows Rows { get; private set; }
        public Columns Columns { get; private set; }
        public Borders Borders { get; private set; }
        public Range Range { get { return new Range(Document, Cells.Cast<TableCell>().Select(c => c.Para).ToList(), null, this); } }

        public Cell Cell(int Row, int Column) { return new Cell(this, Cells[Row - 1, Column - 1]); }
        public void set_Style(ref object Style) { StyleName = Convert.ToString(Style); }
        public bool ApplyStyleHeadingRows { get; set; } = true;
        public bool ApplyStyleLastRow { get; set; }
        public bool ApplyStyleFirstColumn { get; set; } = true;
        public bool ApplyStyleLastColumn { get; set; }
        public bool ApplyStyleRowBands { get; set; } = true;
        public bool ApplyStyleColumnBands { get; set; }
        public bool AllowAutoFit { get; set; } = true;
        public bool AllowPageBreaks { get; set; } = true;

        public void AutoFitBehavior(WdAutoFitBehavior Behavior)
        {
            Fit = Behavior;
            if (Behavior != WdAutoFitBehavior.wdAutoFitFixed)
                for (int c = 0; c < Widths.Length; c++) Widths[c] = null;
        }
    }

    public class Cell
    {
        internal Cell(Table table, TableCell cell) { Range = new Range(table.Document, new List<Para> { cell.Para }, cell, table); }
        public Range Range { get; private set; }
    }

    public class Rows
    {
        private readonly Table _table;
        internal Rows(Table table) { _table = table; }
        public int Count { get { return _table.Cells.GetLength(0); } }
        public Row this[int Index] { get { return new Row(_table, Index - 1); } }
    }

    public class Row
    {
        private readonly Table _table;
        private readonly int _index;
        internal Row(Table table, int index) { _table = table; _index = index; }
        public int HeadingFormat { get { return _table.HeadingRows[_index] ? -1 : 0; } set { _table.HeadingRows[_index] = value != 0; } }
    }

    public class Columns
    {
        private readonly Table _table;
        internal Columns(Table table) { _table = table; }
        public int Count { get { return _table.Widths.Length; } }
        public Column this[int Index] { get { return new Column(_table, Index - 1); } }
        public void AutoFit() { _table.AutoFitBehavior(WdAutoFitBehavior.wdAutoFitContent); }
    }

    // A column's width in points; until set, the columns share the width between the margins.
    public class Column
    {
        private readonly Table _table;
        private readonly int _index;
        internal Column(Table table, int index) { _table = table; _index = index; }

        public float Width
        {
            get
            {
                var page = _table.Document.PageSetup;
                return _table.Widths[_index] ?? (page.PageWidth - page.LeftMargin - page.RightMargin) / _table.Widths.Length;
            }
            set { _table.Widths[_index] = value; _table.Fit = WdAutoFitBehavior.wdAutoFitFixed; }
        }
    }

    public class Borders
    {
        public bool Enable { get; set; } = true;
        public WdLineStyle InsideLineStyle { get; set; } = WdLineStyle.wdLineStyleSingle;
        public WdLineWidth InsideLineWidth { get; set; } = WdLineWidth.wdLineWidth050pt;
        public WdLineStyle OutsideLineStyle { get; set; } = WdLineStyle.wdLineStyleSingle;
        public WdLineWidth OutsideLineWidth { get; set; } = WdLineWidth.wdLineWidth050pt;
    }

    public class Tables : IEnumerable
    {
        private readonly Document _document;
        internal Tables(Document document) { _document = document; }
        private List<Table> Items { get { return _document.Body.OfType<Table>().ToList(); } }
        public int Count { get { return Items.Count; } }
        public Table this[int Index] { get { return Items[Index - 1]; } }
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }

        // The table goes after the range's paragraph, followed by an empty paragraph as in Word.
        public Table Add(Range Range, int NumRows, int NumColumns, object DefaultTableBehavior = null, object AutoFitBehavior = null)
        {
            var table = new Table(_document, NumRows, NumColumns);
            var after = Range.Paras.Last();
            int index = _document.Body.IndexOf(after);
            if (index >= 0 && after.Runs.Count == 0 && !after.PageBreakBefore && after.Bookmarks.Count == 0 && !after.Toc)
                _document.Body[index] = table;
            else
                _document.Body.Insert(index < 0 ? _document.Body.Count : index + 1, table);
            int tableIndex = _document.Body.IndexOf(table);
            if (tableIndex == _document.Body.Count - 1 || !(_document.Body[tableIndex + 1] is Para))
                _document.Body.Insert(tableIndex + 1, new Para());
            if (AutoFitBehavior is WdAutoFitBehavior)
                table.AutoFitBehavior((WdAutoFitBehavior)AutoFitBehavior);
            return table;
        }
    }

    // The document window: the view decides whether the selection is in the body or the page footer.
    public class Window
    {
        private readonly Document _document;
        internal Window(Document document) { _document = document; ActivePane = new Pane(this); }
        internal WdSeekView SeekView { get; set; }
        public Pane ActivePane { get; private set; }
        public Selection Selection { get { return new Selection(_document, SeekView == WdSeekView.wdSeekCurrentPageFooter ? _document.Footer : _document.LastParagraph(), SeekView == WdSeekView.wdSeekMainDocument); } }
    }

    public class Pane
    {
        private readonly Window _window;
        internal Pane(Window window) { _window = window; View = new View(window); }
        public View View { get; private set; }
        public Selection Selection { get { return _window.Selection; } }
    }

    public class View
    {
        private readonly Window _window;
        internal View(Window window) { _window = window; }
        public WdSeekView SeekView { get { return _window.SeekView; } set { _window.SeekView = value; } }
    }

    public class Selection
    {
        private readonly Document _document;
        private readonly Para _para;
        private readonly bool _body;
        internal Selection(Document document, Para para, bool body) { _document = document; _para = para; _body = body; }
        public Range Range { get { return new Range(_document, _para); } }
        public Paragraphs Paragraphs { get { return Range.Paragraphs; } }
        public Fields Fields { get { return new Fields(); } }
        public void TypeText(string Text) { Range.InsertAfter(Text); }

        // In the body, line spacing and space after become the document's paragraph defaults.
        public SelectionFormat ParagraphFormat { get { return new SelectionFormat(_document, _para, _body); } }
    }

    public class SelectionFormat
    {
        private readonly Document _document;
        private readonly ParagraphFormat _format;
        private readonly bool _body;
        internal SelectionFormat(Document document, Para para, bool body) { _document = document; _format = new ParagraphFormat(new List<Para> { para }); _body = body; }
        public WdParagraphAlignment Alignment { get { return _format.Alignment; } set { _format.Alignment = value; } }
        public WdLineSpacing LineSpacingRule { get { return _format.LineSpacingRule; } set { _format.LineSpacingRule = value; if (_body) _document.DefaultLineSpacing = value; } }
        public float SpaceAfter { get { return _format.SpaceAfter; } set { _format.SpaceAfter = value; if (_body) _document.DefaultSpaceAfter = value; } }
    }

    public class Fields
    {
        public void Add(Range Range, ref object Type, ref object Text, ref object PreserveFormatting)
        {
            Range.AddRun(new Run { Field = (WdFieldType)Type });
        }
    }
}
