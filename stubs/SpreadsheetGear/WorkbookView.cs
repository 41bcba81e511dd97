// Stand-in for SpreadsheetGear's WinForms WorkbookView control and its undo command manager (not served):
// the active worksheet is shown in a plain DataGridView; editing a cell raises CellBeginEdit and
// CellEndEdit as the callers handle them, and the entry is written to the worksheet.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace SpreadsheetGear.Commands
{
    // A change to a workbook that can be done, undone and done again.
    public class Command
    {
        private readonly Action _do, _undo;
        public Command(Action execute, Action undo) { _do = execute; _undo = undo; }
        internal void Do() { _do(); }
        internal void Undo() { _undo(); }
    }

    // Executes commands and keeps them for undo and redo.
    public class CommandManager
    {
        private readonly Stack<Command> _undo = new Stack<Command>();
        private readonly Stack<Command> _redo = new Stack<Command>();

        public bool CanUndo { get { return _undo.Count > 0; } }
        public bool CanRedo { get { return _redo.Count > 0; } }

        public void Execute(Command command)
        {
            command.Do();
            _undo.Push(command);
            _redo.Clear();
        }

        public void Undo() { var command = _undo.Pop(); command.Undo(); _redo.Push(command); }
        public void Redo() { var command = _redo.Pop(); command.Do(); _undo.Push(command); }

        // Records an entry already written to a cell.
        internal void RecordEntry(IRange cell, string before, string after)
        {
            _undo.Push(new Command(() => cell.Entry = after, () => cell.Entry = before));
            _redo.Clear();
        }

        // Inserts whole rows (or columns) at the range, shifting the rest down (or right).
        public Command CreateCommandInsert(IRange range)
        {
            return new Command(range.Insert, () => range.Delete());
        }

        // Deletes the range's whole rows (or columns); undo inserts them again with their entries.
        public Command CreateCommandDelete(IRange range)
        {
            var entries = new Dictionary<Tuple<int, int>, string>();
            return new Command(() =>
            {
                entries.Clear();
                var used = range.Worksheet.UsedRange;
                foreach (IRange cell in range.Worksheet.Cells[range.Row, range.Column, Math.Min(range.Row + range.RowCount - 1, used.Row + used.RowCount - 1), Math.Min(range.Column + range.ColumnCount - 1, used.Column + used.ColumnCount - 1)])
                    entries[Tuple.Create(cell.Row, cell.Column)] = cell.Entry;
                range.Delete();
            }, () =>
            {
                range.Insert();
                foreach (var entry in entries)
                    range.Worksheet.Cells[entry.Key.Item1, entry.Key.Item2].Entry = entry.Value;
            });
        }
    }
}

namespace SpreadsheetGear.Windows.Forms
{
    public class CellBeginEditEventArgs : EventArgs
    {
        public CellBeginEditEventArgs(IRange activeCell) { ActiveCell = activeCell; }
        public IRange ActiveCell { get; private set; }
        public bool Cancel { get; set; }
    }

    public class CellEndEditEventArgs : EventArgs
    {
        public CellEndEditEventArgs(IRange activeCell, string entry) { ActiveCell = activeCell; Entry = entry; }
        public IRange ActiveCell { get; private set; }
        public string Entry { get; set; }
        public bool Cancel { get; set; }
    }

    public delegate void CellBeginEditEventHandler(object sender, CellBeginEditEventArgs e);
    public delegate void CellEndEditEventHandler(object sender, CellEndEditEventArgs e);

    public class WorkbookView : UserControl
    {
        private readonly DataGridView _grid = new DataGridView();
        private readonly object _lock = new object();
        private IWorkbook _workbook;
        private IWorksheet _worksheet;

        public WorkbookView()
        {
            _grid.Dock = DockStyle.Fill;
            _grid.AllowUserToAddRows = false;
            _grid.AllowUserToDeleteRows = false;
            _grid.CellBeginEdit += (s, e) =>
            {
                var args = new CellBeginEditEventArgs(ActiveCell);
                CellBeginEdit?.Invoke(this, args);
                e.Cancel = args.Cancel;
            };
            _grid.CellEndEdit += (s, e) =>
            {
                var cell = ActiveCell;
                var args = new CellEndEditEventArgs(cell, Convert.ToString(_grid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value));
                CellEndEdit?.Invoke(this, args);
                if (!args.Cancel)
                    cell.Entry = args.Entry;
                // The grid cannot be rebuilt inside its own edit event.
                if (IsHandleCreated)
                    BeginInvoke((Action)ShowSheet);
            };
            Controls.Add(_grid);
        }

        public event CellBeginEditEventHandler CellBeginEdit;
        public event CellEndEditEventHandler CellEndEdit;

        public object FormulaBar { get; set; }
        public string WorkbookSetState { get; set; }

        public IWorkbook ActiveWorkbook
        {
            get { return _workbook; }
            set { _workbook = value; _worksheet = value == null ? null : value.ActiveWorksheet; ShowSheet(); }
        }

        public IWorksheet ActiveWorksheet
        {
            get { return _worksheet; }
            set { _worksheet = value; if (value != null) value.Select(); ShowSheet(); }
        }

        public IRange ActiveCell
        {
            get
            {
                var current = _grid.CurrentCell;
                return _worksheet == null ? null : _worksheet.Cells[current == null ? 0 : current.RowIndex, current == null ? 0 : current.ColumnIndex];
            }
        }

        public void GetLock() { System.Threading.Monitor.Enter(_lock); }

        public void ReleaseLock()
        {
            System.Threading.Monitor.Exit(_lock);
            ShowSheet();
        }

        // Shows the active worksheet's used area, headed by column letters.
        private void ShowSheet()
        {
            _grid.Rows.Clear();
            _grid.Columns.Clear();
            if (_worksheet == null)
                return;
            var used = _worksheet.UsedRange;
            int rows = used.Row + used.RowCount, columns = used.Column + used.ColumnCount;
            for (int c = 0; c < columns; c++)
                _grid.Columns.Add("C" + c, OfficeOpenXml.ExcelCellAddress.GetColumnLetter(c + 1));
            for (int r = 0; r < rows; r++)
            {
                var values = new object[columns];
                for (int c = 0; c < columns; c++)
                    values[c] = _worksheet.Cells[r, c].Text;
                int index = _grid.Rows.Add(values);
                _grid.Rows[index].HeaderCell.Value = (r + 1).ToString();
                for (int c = 0; c < columns; c++)
                    _grid.Rows[index].Cells[c].ReadOnly = _worksheet.ProtectContents && _worksheet.Cells[r, c].Locked;
            }
        }
    }
}
