using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.IO;
using System.Xml.Linq;
using TruePlanningXLBrain;
using TruePlanningXLDomain;


namespace TruePlanningXLVM.ViewModels
{
    /// <summary>
    /// Backs the input/metric selection grid: a two-row DataTable whose columns A-D are fixed
    /// headers (Order, Level, cost object type, name) and whose columns from E (index 4) hold one
    /// selection each. Row 0 holds the kind ("Metric", "Unit", "Blank" or empty for an input) and
    /// row 1 the name.
    /// </summary>
    public class SelInputMetricsViewModel
    {
        private DataTable myData;
        private ISelInputsMetricsForm myform;
        private IBrain myBrain;

        private List<CatalogDef> catDefs;
        SortedDictionary<int, InputMetricSelection> selectedInpMet;
        /// <summary>
        /// Grid column index the next tree pick writes into; values below 4 mean no selection
        /// column is current.
        /// </summary>
        private int curCol = -1;
        private bool pauseTreeUpdate = false;
        private bool pauseGridUpdate = false;
        private bool DisplayEmtpyInpMetMsg = false;
        private string curTPVersion;
        private bool NoPrefsExist;

        public bool IsCanceled { get; private set; }

        public SelInputMetricsViewModel(string inTPVersion, bool inNoPrefsExist)
        {
            // Cancelled until OK succeeds, so any other close leaves the caller's preferences
            // untouched.
            IsCanceled = true;
            curTPVersion = inTPVersion;
            NoPrefsExist = inNoPrefsExist;
        }

        /// <summary>
        /// Inserts an empty column right after curCol; when nothing at or past E is selected, the
        /// new column becomes E (curCol is set to 3 so the insert lands at index 4).
        /// </summary>
        public void AddColClicked()
        {
            try
            {
                // Blocks ColumnMoved while the grid is rebuilt, since resetting the grid can raise
                // column-move notifications.
                pauseGridUpdate = true;
                myform.SetVMIgnoreColumnDisplayIndex(true);
                if (curCol < 4)
                {
                    curCol = 3;
                    myform.SelectGridColumn(curCol);
                }
                myData = AddColToDataTable(myData);
                SetDataKeepCol(myData);
            }
            finally
            {
                myform.SetVMIgnoreColumnDisplayIndex(false);
                pauseGridUpdate = false;
            }
        }

        public void OKClicked()
        {
            // An invalid PBS ID stops OK entirely; the dialog stays open and IsCanceled stays
            // true.
            if (!myBrain.ValidatePbsID())
            {
                myBrain.SendMsg(myBrain.GetSheetIDsInvalidMsg());
                return;
            }

            IsCanceled = false;
            // make sure the data from the grid is updated
            // into the preferences
            myBrain.GetPreferences().selectedImpMet = GetSetInpMetData();
            // The current PBS selection is stored as pastImpMet, next to the new selection, before
            // the file is saved.
            myBrain.GetPreferences().pastImpMet = myBrain.GetSetInpMetDataFromPBS();
            // save the form data to the prefs file
            myBrain.SavePreferenceData();
            // make sure the grid is fully updated with correct col numbers
            // before updating the excel sheet
            myBrain.SetCurrentOperation(CurrentOperation.SEL_INPMET_FORM);
            // The operation flag is set around the sheet rebuild and reset to NONE afterwards; if
            // UpdateExcelSheeet fails it only logs, so the reset still runs.
            UpdateExcelSheeet();
            myform.SetCloseInitiated(true);
            myform.CloseDialog();
            myBrain.SetCurrentOperation(CurrentOperation.NONE);
        }

        /// <summary>
        /// When no preferences file exists, cancel does nothing and the user must finish with OK.
        /// </summary>
        public void CancelClicked()
        {
            // If the form is open without the prefs file existing
            // user cannot cancel
            if (!NoPrefsExist)
            {
                IsCanceled = true;
                myform.SetCloseInitiated(true);
                myform.CloseDialog();
            }
        }

        public void SetCurrentColumn(int colNumb)
        {
            curCol = colNumb;
        }

        /// <summary>
        /// Only columns from E on can be cleared; the fixed header columns A-D are left alone.
        /// </summary>
        public void ClearColumn()
        {
            try
            {
                myform.SetVMIgnoreColumnDisplayIndex(true);
                if (curCol <= 3)
                {
                    return;
                }
                // row 0 is for "Metric" - clear that too
                myData.Rows[0][curCol] = "Blank";
                // A "Blank" kind with an empty name makes GetSetInpMetData skip the column, except
                // column E which is always kept.
                myData.Rows[1][curCol] = string.Empty;

                SetDataKeepCol(myData);
            }
            catch (Exception ex)
            {
                LogMsg(ex.ToString());
                SendMsg(ex.ToString());
            }
            finally
            {
                myform.SetVMIgnoreColumnDisplayIndex(false);
            }
        }

        /// <summary>
        /// Removes the current selection column; the fixed columns are protected, and a lone column
        /// E is cleared rather than removed so the grid always keeps at least 5 columns.
        /// </summary>
        public void RemoveColumn()
        {
            try
            {
                myform.SetVMIgnoreColumnDisplayIndex(true);
                if (curCol <= 3)
                {
                    return;
                }

                // if only one column - just clear it
                if (curCol == 4 && myData.Columns.Count == 5)
                {
                    ClearColumn();
                    return;
                }

                // Calls the private overload that returns a copy of the table without that column.
                myData = RemoveColumn(curCol, myData);

                // if last col - move back one
                if (curCol == myData.Columns.Count)
                {
                    curCol--;
                }
                SetDataKeepCol(myData);
            }
            catch (Exception ex)
            {
                LogMsg(ex.ToString());
                SendMsg(ex.ToString());
            }
            finally
            {
                myform.SetVMIgnoreColumnDisplayIndex(false);
            }
        }

        /// <summary>
        /// Removes columns at E until 5 remain, then one more call clears the last one
        /// (RemoveColumn clears when only column E is left).
        /// </summary>
        public void RemoveAllColumns()
        {
            curCol = 4;
            while (myData.Columns.Count > 5)
            {
                RemoveColumn();
            }
            RemoveColumn();
        }

        /// <summary>
        /// Indices in columnsToRemove are 0-based selection keys in ascending order; each removal
        /// shifts the later columns left by one, hence the offset. Example: keys 1 and 3 remove
        /// table column 5, then column 7-1=6.
        /// </summary>
        public void RemoveColumns(List<int> columnsToRemove)
        {
            // This is called when items are removed in the PBS structure
            // pbs form has already processed the indicies into their
            // new values. To make sure the values are properly set,
            // always start from scratch from the preference saved values
            myData = ProcessSavedInputMetricData(selectedInpMet);

            int offset = 0;
            foreach (int col in columnsToRemove)
            {
                myData = RemoveColumn(col + 4 - offset, myData);
                offset++;
            }
        }

        /// <summary>
        /// Steps the selection left but never below column E (index 4).
        /// </summary>
        public void SelectPrevRow()
        {
            try
            {
                // first 4 columns are Order, Level, COType, COName
                if (curCol >= 5)
                {
                    curCol--;
                    myform.SelectGridColumn(curCol);
                }
            }
            catch (Exception ex)
            {
                LogMsg(ex.ToString());
                SendMsg(ex.ToString());
            }
        }

        public void SelectNextRow()
        {
            try
            {
                // omit last column - always blank
                if (curCol < myData.Columns.Count - 1)
                {
                    curCol++;
                    myform.SelectGridColumn(curCol);
                }
            }
            catch (Exception ex)
            {
                LogMsg(ex.ToString());
                SendMsg(ex.ToString());
            }
        }

        /// <summary>
        /// Rebuilds the worksheets from the grid: puts the selection into preferences, clears the
        /// PBS structure, recreates the cost object sheets, then recalculates and stores the PBS if
        /// a project is open.
        /// </summary>
        public void UpdateExcelSheeet()
        {
            // This is called when the user clicks OK on the form
            // make sure the prefs reference the new order and data
            // remove existing columns and add new ones
            // then calculate the project - it may have changed

            try
            {
                // make sure to get new data and order into settings
                // it is needed to determine if the data has changed
                myBrain.GetPreferences().selectedImpMet = GetSetInpMetData();
                // save it to the prefrences class - but don't save to file
                myBrain.UpdatePreferences(myBrain.GetPreferences());
          
  
                myBrain.SetExcelScreenUpdating(false);
  
                // this deletes all cataloages in the PBS model
                // which resets the node ID count to 0
                myBrain.ClearPbsStructure();

                if (myBrain.GetPreferences().IncludeAllInputs)
                {
                    myBrain.CreateCOSheetAllInputs();
                }
                else
                {
                    // This deletes all columns with input metrics data and replaces with new ones
                    myBrain.CreateCOSheets();
                }

                // Without an open project the sheets are rebuilt but nothing is recalculated or
                // stored.
                if (myBrain.IsProjectOpen())
                {
                    myBrain.CalculateProject(false, false, true);
                    myBrain.StorePbsStructure();
                }

            }
            catch (Exception ex)
            {
                LogMsg(ex.ToString());
                SendMsg(ex.ToString());
            }
            finally
            {
                // Screen updating is turned back on even after a failure.
                myBrain.SetExcelScreenUpdating(true);
            }
        }

        /// <summary>
        /// Same write-and-advance logic as SelectedTreeNode, but taking the value and kind
        /// directly, without tree-path parsing or the duplicate check.
        /// </summary>
        public void SetColumnData(string value, string type)
        {
            try
            {
                if (curCol < 4)
                {
                    // Having only the four fixed columns adds column E to write into; with
                    // selection columns present but none chosen, the user is asked to pick a
                    // column rather than the value being placed automatically.
                    if (myData.Columns.Count < 5)
                    {
                        curCol = 3;
                        myData = AddColToDataTable(myData);
                    }
                    else
                    {
                        // keep it simple - if row is full do not fill up
                        // remaining columns down onto last column
                        SendMsg("Frm_IMSel_PickNewColumn");
                        return;
                    }
                }

                myData.Rows[1][curCol] = value;
                if (type == "Metric")
                {
                    myData.Rows[0][curCol] = "Metric";
                }
                else
                {
                    myData.Rows[0][curCol] = string.Empty;
                }

                SetDataKeepCol(myData);

                // After a write the selection moves right; on the last column a new empty column
                // is appended so the next pick has somewhere to go.
                if (curCol < myData.Columns.Count - 1)
                {
                    curCol++;
                    myform.SelectGridColumn(curCol);
                }
                else
                {
                    // want to prepare for next col - even though it does not display 
                    // the last col is empty and the tree has been selected. Next time
                    // user selects item display another col
                    AddColClicked();
                }
            }
            catch (Exception ex)
            {
                SendMsg(String.Format("Error occurred: {0}", ex.ToString()));
            }
            finally
            {
                myform.SetVMIgnoreColumnDisplayIndex(false);
            }
        }

        /// <summary>
        /// Copies the grid table into a [row, column] array; the result is always 2 by column count
        /// when the table has its two rows.
        /// </summary>
        public object[,] GetColumnData()
        {
            DataRowCollection rows = myData.Rows;
            int rowscount = rows.Count;
            int columnscount = myData.Columns.Count;
            Object[,] result = new Object[rowscount, columnscount];
            for (int i = 0; i < rowscount; i++)
            {
                DataRow currentRow = rows[i];
                for (int j = 0; j < columnscount; j++)
                {
                    result[i, j] = currentRow[j];
                }
            }
            return result;
        }

        public object[,] GetTreeData(string path)
        {
            return myform.GetTreeData(path);
        }
        /// <param name="path"> 
        /// path - full path of selected tree node
        /// ex: Input~!~Level~!~Level_3~!~Calib_joints
        /// </param>
        public void SelectedTreeNode(string path)
        {
            try
            {
                myform.SetVMIgnoreColumnDisplayIndex(true);
                // regex always in this format
                string[] pieces = Regex.Split(path, "~!~");
                if (pieces.Length < 4)
                {
                    return;
                }

                if (pieces.Length == 4)
                {
                    if (path.Contains("Activities"))
                    {
                        return;
                    }
                }
                if (pieces.Length == 5)
                {
                    if (path.Contains("Resources"))
                    {
                        return;
                    }
                }
                if (pieces.Length == 6)
                {
                    return;
                }

                string type = string.Empty;
                string firstitem = string.Empty;

                // With 4 segments, segment 2 is the kind and segment 3 is stored as the name; a
                // kind of "Metric" marks a metric column.
                if (pieces.Length == 4)
                {
                    // Input~!~Level~!~Level_4.Level_3 = name of activity/resource at level
                    type = pieces[2]; // name of activity/resource at level
                    firstitem = pieces[3]; // actual input metric item - Calib_joints
                }
                if (pieces.Length == 5)
                {
                    // level 6 node items ex:
                    // Input~!~CO Type~!~Assemblies~!~Level_6~!~Calib_angle_2
                    type = pieces[2]; // name of com part list
                    firstitem = pieces[3] + "." + pieces[4];
                }
                // With 7 segments the stored name joins segments 3, 5 and 6 with dots. Dotted
                // names are also treated as units by AddUnit, which refuses them.
                if (pieces.Length == 7)
                {
                    // level 7 node items ex:
                    // Input~!~Level~!~Level_6~!~Level_5.Level_4.Level_3~!~ComponentPartList~!~Assemblies~!~Reported_DrillingRate
                    type = pieces[4]; // name of com part list
                    firstitem = pieces[3] + "." + pieces[5] + "." + pieces[6];
                }

                // don't do anything if data table is not valid
                if (myData == null)
                {
                    return;
                }

                // pause updates until selecting information has completed?
                if (pauseTreeUpdate)
                {
                    return;
                }

                // A name counts as a duplicate only when it has the same kind (metric or not),
                // compared without regard to case.
                if (IsItemDup(firstitem, type))
                {
                    myform.DisplayDupWarning();
                    return;
                }
                if (curCol < 4)
                {
                    if (myData.Columns.Count < 5)
                    {
                        curCol = 3;
                        myData = AddColToDataTable(myData);
                    }
                    else
                    {
                        // keep it simple - if row is full do not fill up
                        // remaining columns down onto last column
                        SendMsg("Frm_IMSel_PickNewColumn");
                        return;
                    }
                }

                myData.Rows[1][curCol] = firstitem;
                if (type == "Metric")
                {
                    myData.Rows[0][curCol] = "Metric";
                }
                else
                {
                    myData.Rows[0][curCol] = string.Empty;
                }

                // update the table display - backs up before setting the data
                // restores curCol
                SetDataKeepCol(myData);

                // point to the next col just to the right
                if (curCol < myData.Columns.Count - 1)
                {
                    curCol++;
                    myform.SelectGridColumn(curCol);
                }
                else
                {
                    // want to prepare for next col - even though it does not display 
                    // the last col is empty and the tree has been selected. Next time
                    // user selects item display another col
                    AddColClicked();
                }
            }
            catch (Exception ex)
            {
                SendMsg(String.Format("Error occurred: {0}", ex.ToString()));
            }
            finally
            {
                myform.SetVMIgnoreColumnDisplayIndex(false);
            }
        }

        public void SendFormMsg(string val)
        {
            SendMsg(val);
        }

        /// <summary>
        /// dispIdx maps each old column index to its new display position; MoveColumn inverts it
        /// with IndexOf to find which old column now sits at each position.
        /// </summary>
        public void ColumnMoved(List<int> dispIdx, int newCol)
        {
            // dispIdx:  zero based list in new order to old column display idx
            // example if column 2 is moved to 4, the list is:
            // 0 is still 1, 1 and 2 are 4 and 5
            // 3 is 2 and 4..4 is 3 - zero based newCol val=3
            try
            {
                if (pauseGridUpdate)
                {
                    return;
                }

                myform.SetVMIgnoreColumnDisplayIndex(true);
  
                // Moves landing in columns A-D are not applied to the data; the reset below puts
                // the grid back.
                if(newCol >= 4)
                {
                    myData = MoveColumn(myData, dispIdx);
                    curCol = newCol;
                }

                // set the data
                // if another column has been added we just want to reset
                // it - none of the underlying data will be changed
                // on setting this the SelectGridColumn is called which
                // always sets col 4..otherwise
                SetDataKeepCol(myData);
            }
            finally
            {
                myform.SetVMIgnoreColumnDisplayIndex(false);
            }
        }

        public List<string> GetNewColumnHeaders(int colCnt)
        {
            List<string> result = new List<string>();

            for (int i = 0; i < colCnt; i++)
            {
                int val = i + 1;
                result.Add(GetExcelLetterHeader(val));
            }

            return result;
        }

        public void IncludeAllInputsChanged(bool isChecked)
        {
            myBrain.GetPreferences().IncludeAllInputs = isChecked;
            myform.DisableGrid(isChecked);
        }

        public void UpdateOutputsOnlyOnCalculate(bool isChecked)
        {
            myBrain.GetPreferences().OnlyUpdateOutputsOnCalculate = isChecked;
        }
        public void UpdateOutputsOnlyOnOpen(bool isChecked)
        {
            myBrain.GetPreferences().OnlyUpdateOutputsOnOpen = isChecked;
        }

        public void GenNamedRangesChanged(bool isChecked)
        {
            myBrain.GetPreferences().GenNameRangesOnOpen = isChecked;
        }

        public void SortInputAlphaChanged(bool isChecked)
        {
            myBrain.GetPreferences().SortInputsAlpha = isChecked;
            GetCatalogData();
            myform.SetTreeInfo(catDefs);
        }

        /// <summary>
        /// Selects the last column, and never a column left of E.
        /// </summary>
        public void MakeLastColSelectedOnLoad()
        {
            int lastCol = myData.Columns.Count - 1;
            if (lastCol < 4)
            {
                lastCol = 4;
            }
            myform.SelectGridColumn(lastCol);
        }

        public void UnitWithMetricHeaderChanged(bool isChecked)
        {
            myBrain.GetPreferences().UnitWithMetricHeader = isChecked;
        }

        public void UnitWithMetricValueChanged(bool isChecked)
        {
            myBrain.GetPreferences().UnitWithMetricValue = isChecked;
        }
        public void AutoFormatColumns(bool isChecked)
        {
            myBrain.GetPreferences().AutoFormatColumns = isChecked;
        }

        /// <summary>
        /// Inserts a "Unit" column right after the selected input, with the same name. Metrics,
        /// blanks and dotted names get no unit column.
        /// </summary>
        public void AddUnit()
        {
            try
            {
                pauseGridUpdate = true;
                myform.SetVMIgnoreColumnDisplayIndex(true);
                // the col index is based on excel where A, B, and C cols
                // are the first too, so always use the curCol
                // which has no offset
                int colToUnit = curCol;

                string unitName = myData.Rows[1][colToUnit].ToString();

                // Metric check
                if (myData.Rows[0][curCol].ToString() == "Metric")
                {
                    return;
                }

                // Blank check
                if (string.IsNullOrEmpty(unitName))
                {
                    return;
                }

                // already a unit check
                if (unitName.Contains('.')) // matches
                {
                    return;
                }

                // add col and fill in data
                myData = AddColToDataTable(myData);
                myData.Rows[0][curCol] = "Unit";
                myData.Rows[1][curCol] = unitName;

                SetDataKeepCol(myData);
            }
            finally
            {
                myform.SetVMIgnoreColumnDisplayIndex(false);
                pauseGridUpdate = false;
            }

        }

        /// <summary>
        /// Replaces the grid with the selection stored in the PBS, making sure column E exists and
        /// selecting the last column.
        /// </summary>
        public void ImportFromPBS()
        {
            // get data from pbs
            selectedInpMet = myBrain.GetSetInpMetDataFromPBS();

            // build data grid
            myData = ProcessSavedInputMetricData(selectedInpMet);
            // curCol is set before AddColToDataTable, which inserts after curCol; with only the
            // fixed columns this appends column E.
            curCol = myData.Columns.Count - 1;
            if (myData.Columns.Count < 5)
            {
                myData = AddColToDataTable(myData);
            }
            curCol = myData.Columns.Count - 1;
            SetDataKeepCol(myData);
            myform.SelectGridColumn(myData.Columns.Count - 1);

        }

        public void SetupMCOptimizer(SortedDictionary<int,InputMetricSelection> selInpMet)
        {
           selectedInpMet = selInpMet;
            // build data grid
            myData = ProcessSavedInputMetricData(selectedInpMet);
            curCol = myData.Columns.Count - 1;
            SetDataKeepCol(myData);
            myform.SelectGridColumn(myData.Columns.Count - 1);

        }
        public void ConfigureVM(SortedDictionary<int, InputMetricSelection> selInpMet, IBrain inBrain)
        {
            selectedInpMet = selInpMet;
            myBrain = inBrain;

            GetCatalogData();
        }
        /// <summary>
        /// Attaches the form and fills it: tree, grid built from the saved selection with at least
        /// column E, last column selected, and each option checkbox set from the preferences.
        /// </summary>
        public void SetSelectInpMetForm(ISelInputsMetricsForm inForm)
        {
            try
            {
                // The rebuild raises column-move notifications, which are ignored while this flag
                // is set.
                pauseGridUpdate = true;
                // pointer
                myform = inForm;
                // reset the flag
                myform.SetCloseInitiated(false);

                myform.SetEmptyImpMetListMsgFlag(DisplayEmtpyInpMetMsg);

                // setup tree items
                myform.SetTreeInfo(catDefs);

                // build data grid
                myData = ProcessSavedInputMetricData(selectedInpMet);
                curCol = myData.Columns.Count - 1;
                if (myData.Columns.Count < 5)
                {
                    myData = AddColToDataTable(myData);
                }
                curCol = myData.Columns.Count - 1;
                SetDataKeepCol(myData);
                // select last col for input in prep for tree selection
                myform.SelectGridColumn(myData.Columns.Count - 1);

                // setup the include all inputs checkbox - and disable-enable
                myform.SetIncludeAllInputs(myBrain.GetPreferences().IncludeAllInputs);
                myform.DisableGrid(myBrain.GetPreferences().IncludeAllInputs);
                myform.SetUpdateOutputsOnlyOnCalculate(myBrain.GetPreferences().OnlyUpdateOutputsOnCalculate);
                myform.SetUpdateOutputsOnlyOnOpen(myBrain.GetPreferences().OnlyUpdateOutputsOnOpen);
                myform.SetGenNamedRanges(myBrain.GetPreferences().GenNameRangesOnOpen);
                myform.SetSortAlpha(myBrain.GetPreferences().SortInputsAlpha);
                myform.SetUnitWithMetricHeader(myBrain.GetPreferences().UnitWithMetricHeader);
                myform.SetUnitWithMetricValue(myBrain.GetPreferences().UnitWithMetricValue);
                myform.SetAutoFormatColumns(myBrain.GetPreferences().AutoFormatColumns);
            }
            catch (Exception ex)
            {
                SendMsg(ex.ToString());
            }
            finally
            {
                pauseGridUpdate = false;
                myform.SetVMIgnoreColumnDisplayIndex(false);
            }
        }

        /// <summary>
        /// Converts grid columns from E onward into selections keyed from 0 (E is key 0). "Blank"
        /// columns are skipped except E, so keys can have gaps; row-0 text other than "Metric" and
        /// "Unit" becomes "Input".
        /// </summary>
        public SortedDictionary<int, InputMetricSelection> GetSetInpMetData()
        {
            SortedDictionary<int, InputMetricSelection> result = new SortedDictionary<int, InputMetricSelection>();

            int colCnt = myData.Columns.Count;
            // start in col E
            for (int i = 4; i < colCnt; i++)
            {
                string value = myData.Rows[1][i].ToString();
                if (myData.Rows[0][i].ToString() != "Blank" || i <= 4)
                {
                    int key = i - 4;
                    InputMetricSelection impMet = new InputMetricSelection();
                    impMet.Order = key;
                    impMet.Name = value;
                    if (myData.Rows[0][i].ToString() == "Metric")
                    {
                        impMet.Type = "Metric";
                    }
                    else if (myData.Rows[0][i].ToString() == "Unit")
                    {
                        impMet.Type = "Unit";
                    }
                    else
                    {
                        impMet.Type = "Input"; // Input Metric in MC branch
                    }
                    result.Add(key, impMet);
                }
            }

            return result;

        }

        public void SetDisplayEmptyInpMetMsg(bool show)
        {
            DisplayEmtpyInpMetMsg = show;
        }

        // 
        // PRIVATES - some are public from Interface IBrain
        //

        // Used to keep col Position in case of moving in either
        // scrolling direction - as views only diaply par of the data
        // but the underlying datatable is full
        private void SetDataKeepCol(DataTable dt)
        {
            try
            {
                myform.SetVMIgnoreColumnDisplayIndex(true);
                int okCol = curCol;
                DataTable pass = dt.Copy();
                myform.SetGridData(pass);
                curCol = okCol;
                myform.SelectGridColumn(curCol);
            }
            finally
            {
                myform.SetVMIgnoreColumnDisplayIndex(false);
            }
        }

        /// <summary>
        /// Returns a new table with one more column, shifting every column after curCol right by
        /// one and moving curCol onto the empty gap. Example: 5 columns with curCol 4 become 6 with
        /// the new column at index 5.
        /// </summary>
        private DataTable AddColToDataTable(DataTable dt)
        {
            DataTable newDT = new DataTable();

            for (int i = 0; i < dt.Columns.Count; i++)
            {
                int val = i + 1;
                newDT.Columns.Add(GetExcelLetterHeader(val));
            }
            int tmpCnt = dt.Columns.Count;
            tmpCnt++;
            int newCnt = tmpCnt;
            newDT.Columns.Add(GetExcelLetterHeader(newCnt));

            // A table with no rows is not copied: the placeholder row is added to the old table
            // and the new, empty table is returned.
            if (dt.Rows.Count > 0)
            {
                foreach (DataRow row in dt.Rows)
                {
                    // old dt had 5 cols -> new dt has 6 cols
                    Object[] values = new Object[newCnt];
                    for (int i = 0; i < dt.Columns.Count; i++)
                    {
                        int newIdx = i;
                        if (i > curCol)
                        {
                            newIdx++;
                        }
                        values[newIdx] = row[i];
                    }
                    newDT.Rows.Add(values);
                }
                // all original data is copied - set cur col to the new
                // free column 
                curCol++;
                newDT.Rows[0][curCol] = "Add Input or Metric";
            }
            else
            {
                object[] values = new object[1];
                values[0] = "Add Input or Metric";
                dt.Rows.Add(values);
            }

            return newDT;
        }

        private DataTable ProcessSavedInputMetricDataOrig(SortedDictionary<int,InputMetricSelection> data)
        {
            DataTable result = new DataTable();

            // always at least have 4 cols with text items on row 1
            // or 3 keys in each row - ends up with 5 cols
            // column E (col 5) must be in all the time to enable the
            // knowledge of the next column to set when tree is chosen
            int columnCnt = 4;
            int newColCnt = 0;
            if (data.Count() > 0)
            {
                newColCnt = Convert.ToInt32(data.Keys.Max(z => z).ToString());
            }
            
            columnCnt = columnCnt + newColCnt;

            for (int i = 1; i <= columnCnt; i++)
            {
                result.Columns.Add(GetExcelLetterHeader(i));
            }

            object[] row1Objects = new Object[columnCnt];
            object[] row2Objects = new Object[columnCnt];
            row2Objects[0] = myBrain.LRS("XLHeader_Order");
            row2Objects[1] = myBrain.LRS("XLHeader_Level");
            row2Objects[2] = myBrain.LRS("XLHeader_CostObjectType");
            row2Objects[3] = myBrain.LRS("XLHeader_COName");

            // for all the non saved inp met - don't include indexes
            // on new ones
            for (int i = 0; i < newColCnt; i++)
            {
                int dtIdx = i + 4;
                if (data.ContainsKey(i))
                {
                    InputMetricSelection imSel = data[i];
                    if (imSel.Type == "Metric")
                    {
                        row1Objects[dtIdx] = "Metric";
                    }
                    row2Objects[dtIdx] = imSel.Name;
                }
                else
                {
                    row1Objects[dtIdx] = "Blank";
                    row2Objects[dtIdx] = string.Empty;
                }
            }

            result.Rows.Add(row1Objects);
            result.Rows.Add(row2Objects);

            return result;
        }

        /// <summary>
        /// Builds the two-row grid from saved selections: 4 fixed columns plus one per key up to
        /// the highest key (0-based). Keys {0, 2} give 4+3=7 columns with column 5 marked "Blank".
        /// </summary>
        private DataTable ProcessSavedInputMetricData(SortedDictionary<int, InputMetricSelection> data)
        {
            DataTable result = new DataTable();

            // always at least have 4 cols with text items on row 1
            // or 3 keys in each row - ends up with 5 cols
            // column E (col 5) must be in all the time to enable the
            // knowledge of the next column to set when tree is chosen
            int columnCnt = 4;
            int newColCnt = 0;
            // With no saved selections only the 4 fixed columns are built; callers add column E
            // themselves.
            if (data.Count() > 0)
            {
                // keys are 0 based
                newColCnt = Convert.ToInt32(data.Keys.Max(z => z).ToString());
                newColCnt++;
            }

            columnCnt = newColCnt + columnCnt;

            for (int i = 1; i <= columnCnt; i++)
            {
                result.Columns.Add(GetExcelLetterHeader(i));
            }

            object[] row1Objects = new Object[columnCnt];
            object[] row2Objects = new Object[columnCnt];
            row2Objects[0] = myBrain.LRS("XLHeader_Order");
            row2Objects[1] = myBrain.LRS("XLHeader_Level");
            row2Objects[2] = myBrain.LRS("XLHeader_CostObjectType");
            row2Objects[3] = myBrain.LRS("XLHeader_COName");

            // for all the non saved inp met - don't include indexes
            // on new ones
            for (int i = 0; i < newColCnt; i++)
            {
                int dtIdx = i + 4;
                if (data.ContainsKey(i))
                {
                    InputMetricSelection imSel = data[i];
                    if (imSel.Type == "Metric")
                    {
                        row1Objects[dtIdx] = "Metric";
                    }
                    else if (imSel.Type == "Unit")
                    {
                        row1Objects[dtIdx] = "Unit";
                    }
                    row2Objects[dtIdx] = imSel.Name;
                }
                else
                {
                    row1Objects[dtIdx] = "Blank";
                    row2Objects[dtIdx] = string.Empty;
                }
            }

            result.Rows.Add(row1Objects);
            result.Rows.Add(row2Objects);

            return result;
        }

        /// <summary>
        /// Converts a 1-based index to spreadsheet letters: 1=A, 26=Z, 27=AA (modulo 0 gives A,
        /// then (27-1)/26=1 gives A in front).
        /// </summary>
        private string GetExcelLetterHeader(int i)
        {
            // 27 = AA, 28 = AB, 29 = AC
            // 26 = Z, 25 = Y, 24=X
            int dividend = i;
            int modulo = 0;
            string columnName = String.Empty;

            do
            {
                modulo = (dividend - 1) % 26;
                Int32 num = modulo + 65;
                Byte[] bytes = new Byte[] { (byte)num };
                columnName = System.Text.Encoding.ASCII.GetString(bytes) + columnName;   // <--- reverse order!!!
                dividend = (int)((dividend - modulo) / 26);
            } while (dividend > 0);
            return columnName;
        }

        /// <summary>
        /// Returns a copy of the table without column col; the generic letter headers are rebuilt
        /// so they stay in sequence.
        /// </summary>
        private DataTable RemoveColumn(int col, DataTable origDT)
        {
            DataTable newDT = new DataTable();

            // cols - 1 as col is removed
            for (int i = 0; i < origDT.Columns.Count - 1; i++)
            {
                int val = i + 1;
                newDT.Columns.Add(GetExcelLetterHeader(val));
            }

            // loop through and skip the col to remove
            foreach (DataRow row in origDT.Rows)
            {
                Object[] values = new Object[newDT.Columns.Count];
                for (int i = 0; i < origDT.Columns.Count; i++)
                {
                    if (i != col)
                    {
                        int newIdx = i;
                        if (i > col)
                        {
                            newIdx--;
                        }
                        values[newIdx] = row[i];
                    }
                }
                newDT.Rows.Add(values);
            }

            return newDT;
        }

        private void SendMsg(string msg)
        {
            myBrain.SendMsg(msg);
        }
        private void SendStatus(string status)
        {
            myBrain.SendStatus(status);
        }
        private void LogMsg(string msg)
        {
            myBrain.LogMsg(msg);
        }
        private bool AskYesNo(string msg)
        {
            myBrain.SetYesNo(false);
            myBrain.AskYesNo("File Version Warning", msg);

            // returns default no
            return myBrain.CheckIsYes();
        }

        /// <summary>
        /// Rebuilds the table in display order: position i takes the old column whose dispIdx entry
        /// equals i. Only the first two rows are carried over.
        /// </summary>
        private DataTable MoveColumn(DataTable inDT, List<int> dispIdx)
        {
            DataTable newDT = new DataTable();
            object[] newHeaderObj;
            object[] newRow2Obj;

            // only use the generic column headers ex:
            // A, B, C, D, E, F....not specific text in them
            for (int i = 0; i < inDT.Columns.Count; i++)
            {
                int val = i + 1;
                newDT.Columns.Add(GetExcelLetterHeader(val));
            }
   
            newHeaderObj = new Object[newDT.Columns.Count];
            newRow2Obj = new Object[newDT.Columns.Count];

            for(int i = 0; i < dispIdx.Count; i++)
            {
                int prevCol = dispIdx.IndexOf(i);
                if (inDT.Rows[0][prevCol] != null)
                {
                    newHeaderObj[i] = (inDT.Rows[0][prevCol]);
                }
                if (inDT.Rows[1][prevCol] != null)
                {
                    newRow2Obj[i] = (inDT.Rows[1][prevCol]);
                }
            }

            newDT.Rows.Add(newHeaderObj);
            newDT.Rows.Add(newRow2Obj);

            return newDT;

        }

        private void ExploreDataTable(DataTable dt, string msg)
        {
            int cols = dt.Columns.Count;

            List<string> colNames = new List<string>();
            for (int i = 0; i < cols; i++)
            {
                colNames.Add(dt.Columns[i].ColumnName);
            }

            List<string> row1Items = new List<string>();
            List<string> row2Items = new List<string>();
            for (int i = 0; i < cols; i++)
            {
                row1Items.Add(dt.Rows[0][i].ToString());
                row2Items.Add(dt.Rows[1][i].ToString());
            }

            StringBuilder sb = new StringBuilder();

            sb.AppendLine(msg);
            sb.AppendLine("DataGridView");
            foreach (string item in colNames)
            {
                sb.AppendFormat("{0} : ", item);
            }
            sb.AppendLine("");

            sb.AppendLine("-----------------------------");
            foreach (string item in row1Items)
            {
                sb.AppendFormat("{0} : ", item);
            }
            sb.AppendLine("");
            sb.AppendLine("-----------------------------");
            foreach (string item in row2Items)
            {
                sb.AppendFormat("{0} : ", item);

            }
        }

        /// <summary>
        /// Inputs and units share the empty kind here, since any kind other than "Metric" is
        /// compared as empty text; the kind comparison is case-sensitive.
        /// </summary>
        private bool IsItemDup(string item, string inMetric)
        {
            // only compare to existing inputs or metrics
            // they could be duplicated but not as a metric and vise versa
            string compMetric = inMetric;
            if (compMetric != "Metric")
            {
                compMetric = string.Empty;
            }
            bool result = false;
            int cols = myData.Columns.Count;
            for (int i = 0; i < cols; i++)
            {
                if (string.Compare(myData.Rows[1][i].ToString(), item, true) == 0
                    && string.Compare(myData.Rows[0][i].ToString(), compMetric, false) == 0)
                {
                    result = true; ;
                    i = cols;
                }
            }
            return result;
        }

        private bool IsColLastCol(int targetCol, DataTable dt)
        {
            bool result = false;
            int cols = dt.Columns.Count;
            if (targetCol == cols - 1)
            {
                result = true;
            }
            return result;
        }

        private void GetCatalogData()
        {
            catDefs = myBrain.GetCatalogTreeData(myBrain.GetPreferences().SortInputsAlpha);
        }
    }
}
