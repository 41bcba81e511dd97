// Stand-in for SpreadsheetGear's WPF WorkbookView control (not served): it holds the active workbook,
// worksheet, selection and command manager that the views use, shows the active worksheet's used area
// in a DataGrid, and raises the events the XAML wires when a cell entry is made.
using System;
using System.Data;
using System.Windows;
using System.Windows.Controls;
using SpreadsheetGear.Commands;
using SpreadsheetGear.Data;

namespace SpreadsheetGear.Windows.Controls
{
    public class RangeChangedEventArgs : EventArgs
    {
        public RangeChangedEventArgs(IRange range) { Range = range; }
        public IRange Range { get; private set; }
    }

    public class CellEndEditEventArgs : EventArgs
    {
        public CellEndEditEventArgs(IRange activeCell, string entry) { ActiveCell = activeCell; Entry = entry; }
        public IRange ActiveCell { get; private set; }
        public string Entry { get; set; }
        public bool Cancel { get; set; }
    }

    public class RangeSelectionChangedEventArgs : EventArgs
    {
        public RangeSelectionChangedEventArgs(IRange rangeSelection) { RangeSelection = rangeSelection; }
        public IRange RangeSelection { get; private set; }
    }

    public class ActiveTabChangedEventArgs : EventArgs { }

    public class ScrollPositionChangedEventArgs : EventArgs { }

    // The formula bar: shows the entry of the bound view's selected cell.
    public class FormulaBar : TextBox
    {
        public static readonly DependencyProperty WorkbookViewProperty = DependencyProperty.Register(
            "WorkbookView", typeof(WorkbookView), typeof(FormulaBar), new PropertyMetadata(null, (d, e) =>
            {
                var view = e.NewValue as WorkbookView;
                if (view != null)
                    view.RangeSelectionChanged += (s, a) => ((FormulaBar)d).Text = a.RangeSelection.Formula;
            }));

        public WorkbookView WorkbookView
        {
            get { return (WorkbookView)GetValue(WorkbookViewProperty); }
            set { SetValue(WorkbookViewProperty, value); }
        }
    }

    public class WorkbookView : ContentControl
    {
        private readonly DataGrid _grid = new DataGrid { AutoGenerateColumns = true, CanUserAddRows = false };
        private readonly object _lock = new object();
        private readonly CommandManager _commands = new CommandManager();
        private WorkbookSet _set;
        private IWorksheet _worksheet;
        private IRange _selection;

        public WorkbookView()
        {
            Content = _grid;
            // The grid's rows are the used range's rows below its first, which heads the columns.
            _grid.CellEditEnding += (s, e) =>
            {
                var editor = e.EditingElement as TextBox;
                if (editor != null)
                    EnterCell(ActiveWorksheet.UsedRange[e.Row.GetIndex() + 1, e.Column.DisplayIndex], editor.Text);
            };
            _grid.CurrentCellChanged += (s, e) =>
            {
                if (_grid.CurrentCell.Column == null)
                    return;
                int row = _grid.Items.IndexOf(_grid.CurrentCell.Item) + 1;
                _selection = ActiveWorksheet.UsedRange[row, _grid.CurrentCell.Column.DisplayIndex];
                RangeSelectionChanged?.Invoke(this, new RangeSelectionChangedEventArgs(_selection));
            };
        }

        public event EventHandler<RangeChangedEventArgs> RangeChanged;
        public event EventHandler<CellEndEditEventArgs> CellEndEdit;
        public event EventHandler<RangeSelectionChangedEventArgs> RangeSelectionChanged;
        public event EventHandler<ActiveTabChangedEventArgs> ActiveTabChanged;
        public event EventHandler<ScrollPositionChangedEventArgs> ScrollPositionChanged;

        public bool AllowEditCommands { get; set; }
        public bool AllowWorkbookExplorer { get; set; }
        public CommandManager ActiveCommandManager { get { return _commands; } }

        // A view starts with a workbook set holding one empty workbook.
        public IWorkbookSet ActiveWorkbookSet
        {
            get
            {
                if (_set == null)
                    (_set = (WorkbookSet)Factory.GetWorkbookSet()).Workbooks.Add();
                return _set;
            }
        }

        // The view shows its set's active workbook: the one last added, opened or given to it.
        public IWorkbook ActiveWorkbook
        {
            get { return ((WorkbookSet)ActiveWorkbookSet).Active; }
            set
            {
                _set = (WorkbookSet)value.WorkbookSet;
                _set.Active = (Workbook)value;
                _worksheet = null;
                Refresh();
            }
        }

        public IWorksheet ActiveWorksheet
        {
            get
            {
                if (_worksheet == null || _worksheet.Workbook != ActiveWorkbook)
                    _worksheet = ActiveWorkbook.ActiveWorksheet;
                return _worksheet;
            }
            set
            {
                _worksheet = value;
                value.Select();
                _selection = null;
                ActiveTabChanged?.Invoke(this, new ActiveTabChangedEventArgs());
                Refresh();
            }
        }

        public ISheet ActiveSheet { get { return ActiveWorksheet; } }
        public IWorksheetWindowInfo ActiveWorksheetWindowInfo { get { return ActiveWorksheet.WindowInfo; } }
        public IRange RangeSelection { get { return _selection ?? (_selection = ActiveWorksheet.Cells[0, 0]); } }
        public IRange ActiveCell { get { return RangeSelection[0, 0]; } }

        public void GetLock() { System.Threading.Monitor.Enter(_lock); }

        public void ReleaseLock()
        {
            System.Threading.Monitor.Exit(_lock);
            Refresh();
        }

        // Writes an entry into a cell as the user would: CellEndEdit may change it, then the range
        // changes and the entry can be undone.
        private void EnterCell(IRange cell, string entry)
        {
            var args = new CellEndEditEventArgs(cell, entry);
            CellEndEdit?.Invoke(this, args);
            if (args.Cancel)
                return;
            string before = cell.Entry;
            cell.Entry = args.Entry;
            _commands.RecordEntry(cell, before, args.Entry);
            RangeChanged?.Invoke(this, new RangeChangedEventArgs(cell));
        }

        private string _clipboard;
        private IRange _cutCell;

        public void Copy() { _clipboard = RangeSelection.Entry; _cutCell = null; }
        public void Cut() { _clipboard = RangeSelection.Entry; _cutCell = RangeSelection; }

        // Pastes the copied or cut entry into the selection; a cut cell is emptied.
        public void Paste()
        {
            if (_clipboard == null)
                return;
            EnterCell(RangeSelection, _clipboard);
            if (_cutCell != null)
                EnterCell(_cutCell, "");
            _cutCell = null;
        }

        private void Refresh()
        {
            if (ActiveWorkbook == null)
                return;
            var used = ActiveWorksheet.UsedRange;
            _grid.ItemsSource = used.GetDataTable(GetDataFlags.FormattedText).DefaultView;
            ScrollPositionChanged?.Invoke(this, new ScrollPositionChangedEventArgs());
        }
    }
}
