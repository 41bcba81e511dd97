using System;
using System.Collections.Generic;
using System.Linq;

namespace TruePlanningXLBrain {
    /// <summary>
    /// Tracks unsaved changes. It keeps a general dirty flag plus the exact calculator cells
    /// (sheet, row, column) and notes cells (row, column) that changed.
    /// </summary>
    internal class ExcelDirtyManager {
        private Boolean isDirty;
        private List<Tuple<String, Int32, Int32>> dirtyCalculatorCells;
        private List<Tuple<Int32, Int32>> dirtyNotesCells;
        private Boolean ignoreCalcRowChanges;

        public ExcelDirtyManager() {
            this.isDirty = false;
            this.dirtyCalculatorCells = new List<Tuple<String, Int32, Int32>>();
            this.dirtyNotesCells = new List<Tuple<Int32, Int32>>();
            this.ignoreCalcRowChanges = false;
        }

        public Boolean IsDirty() {
            return this.isDirty;
        }

        public Boolean CalculatorsAreDirty() {
            return this.dirtyCalculatorCells.Count > 0;
        }

        public Boolean NotesAreDirty() {
            return this.dirtyNotesCells.Count > 0;
        }

        /// <summary>
        /// Hands back the live list rather than a copy, so callers see later additions and clears.
        /// </summary>
        public List<Tuple<String, Int32, Int32>> GetDirtyCalculatorCells() {
            return this.dirtyCalculatorCells;
        }

        public List<Tuple<Int32, Int32>> GetDirtyNotesCells() {
            return this.dirtyNotesCells;
        }

        /// <summary>
        /// row and column are 1-based, like Excel, and the stored points are 0-based. For row 3,
        /// column 2 and a 2x1 range, the stored points are (2,1) and (3,1).
        /// </summary>
        public void AddRangeToDirtyCalculatorCells(String sheetName, int row, int column, object[,] range) {
            this.isDirty = true;
            int offsetRow = row - 1;
            int offsetColumn = column - 1;

            // Uses only the range's lengths, not its values or lower bounds, so Excel's 1-based
            // arrays work the same as 0-based ones.
            for (int i = 1; i <= range.GetLength(0); i++) {
                for (int j = 1; j <= range.GetLength(1); j++) {
                    // we are going to keep track of 2-dimension points rather than adding the dirty range because it is common practice to
                    //  declare an array the size of the sheet, and perform many small dirty range updates instead of few large dirty ranges.
                    //  as a result we can save a lot of memory by keeping track of 2-dimension points.
                    var dirtyPoint = new Tuple<String, int, int>(sheetName, offsetRow + i - 1, offsetColumn + j - 1);
                    // Tuple compares by value, so a repeated cell is stored once. Contains makes
                    // each add linear in the number of tracked cells.
                    if (!this.dirtyCalculatorCells.Contains(dirtyPoint)) {
                        this.dirtyCalculatorCells.Add(dirtyPoint);
                    }
                }
            }
        }

        public void AddRangeToDirtyNotesCells(int row, int column, object[,] range) {
            this.isDirty = true;
            int offsetRow = row - 1;
            int offsetColumn = column - 1;

            for (int i = 1; i <= range.GetLength(0); i++) {
                for (int j = 1; j <= range.GetLength(1); j++) {
                    // we are going to keep track of 2-dimension points rather than adding the dirty range because it is common practice to
                    //  declare an array the size of the sheet, and perform many small dirty range updates instead of few large dirty ranges.
                    //  as a result we can save a lot of memory by keeping track of 2-dimension points.
                    var dirtyPoint = new Tuple<int, int>(offsetRow + i - 1, offsetColumn + j - 1);
                    if (!this.dirtyNotesCells.Contains(dirtyPoint)) {
                        this.dirtyNotesCells.Add(dirtyPoint);
                    }
                }
            }
        }

        public void Clean() {
            this.isDirty = false;
            this.dirtyCalculatorCells.Clear();
            this.dirtyNotesCells.Clear();
        }

        /// <summary>
        /// Resets the general flag but keeps the tracked calculator and notes cells, so
        /// CalculatorsAreDirty and NotesAreDirty can still be true.
        /// </summary>
        public void CleanExceptCalcsAndNotes() {
            this.isDirty = false;
        }

        public void Dirty() {
            this.isDirty = true;
        }

        /// <summary>
        /// The flag clears only when no notes remain dirty either. A Dirty() call made without
        /// tracked cells is dropped here too.
        /// </summary>
        public void CleanCalculators() {
            this.dirtyCalculatorCells.Clear();
            if (this.dirtyCalculatorCells.Count() == 0 && this.dirtyNotesCells.Count() == 0) {
                this.isDirty = false;
            }
        }

        public void CleanNotes() {
            this.dirtyNotesCells.Clear();
            if (this.dirtyCalculatorCells.Count() == 0 && this.dirtyNotesCells.Count() == 0) {
                this.isDirty = false;
            }
        }

        /// <summary>
        /// This only stores the setting; the manager's own tracking methods never read it.
        /// </summary>
        public void SetIgnoreCalcRowChanges(Boolean ignoreCalcRowChanges) {
            this.ignoreCalcRowChanges = ignoreCalcRowChanges;
        }

        public Boolean GetIgnoreCalcRowChanges() {
            return this.ignoreCalcRowChanges;
        }
    }
}
