/*
 * Saves the prepared workbook as an Excel file, then drives Word through COM interop to build a
 * report document of summaries, per-section tables, CER data, finding data, input differences and
 * an appendix. CreateReport is the entry point: it clears old report files, then calls
 * WriteExcelDataFile and WriteWordReport in turn, passing a running step number so each stage
 * reports progress through the background worker. WriteWordReport opens a new Word document and
 * calls the section writers in a fixed order, each appending text through InsertLine and tables
 * through WriteTable, and ends by refreshing the table of contents, adding page numbers and
 * saving. Shared state lives in fields: the data source and configuration read everywhere, page
 * width and margins captured from the new document for image sizing, _useAttribute set by the
 * section loops and read when activity headings are chosen, and process-id snapshots that let the
 * finally block kill Word and Excel processes launched during the run.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SpreadsheetGear;
using SpreadsheetGear.Charting;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using TrueBOE.Model;
using Word = Microsoft.Office.Interop.Word;

namespace TrueBOE
{
    public partial class ReportEngine
    {
        private object endDoc = NameDefinition.EndOfDoc;

        /// <summary>
        /// Holds the workbook and the data tables and sensitivity dictionaries that the writers
        /// below read.
        /// </summary>
        private ReportDataSource _reportDataSource;

        /// <summary>
        /// User options, report path and name, currency symbol and column-name helpers;
        /// UpdateCERSelectionForCostObjects writes into its per-cost-object CER selections, and the
        /// other methods only read it.
        /// </summary>
        private ReportConfiguration _reportConfiguration;

        /// <summary>
        /// Progress sink handed to Global.BackgroundWorkerReportProgress by every stage, each call
        /// pairing a bar value from CommonUtilities.GetProgressBarValue with a label that starts
        /// with the step string.
        /// </summary>
        private BackgroundWorker _generateReportBackGroundWorker;

        /// <summary>
        /// Ids of Excel processes running just before Word is launched in WriteWordReport; the
        /// finally block there compares them against a fresh list and kills any Excel process whose
        /// id is not in this snapshot.
        /// </summary>
        private List<int> _preExcelProcessIds { get; set; }

        /// <summary>
        /// Same snapshot for Word processes, so the Word instance created by this run is killed in
        /// the finally block even when an exception stops the run before Quit.
        /// </summary>
        private List<int> _preWordProcessIds { get; set; }

        /// <summary>
        /// Prefix passed to CommonUtilities.GetStepString for every progress label, so all stages
        /// report under the same operation name.
        /// </summary>
        private string _operationName = "Creating Report";

        /// <summary>
        /// Set to true only by the attribute-level branch of the section loops and back to false at
        /// their start; WriteActivity reads it to choose a deeper heading level for activity
        /// titles.
        /// </summary>
        private bool _useAttribute;

        public ReportDataSource ReportDataSource
        {
            get { return _reportDataSource; }
            set { _reportDataSource = value; }
        }

        public ReportConfiguration ReportConfiguration
        {
            get { return _reportConfiguration; }
            set { _reportConfiguration = value; }
        }

        public BackgroundWorker GenerateReportBackGroundWorker
        {
            get { return _generateReportBackGroundWorker; }
            set { _generateReportBackGroundWorker = value; }
        }

        // Override settings for word report page width
        public float PageWidth { get; set; }
        /// <summary>
        /// Together with PageWidth these are copied from the new document's PageSetup in
        /// WriteWordReport, after PreDocumentFormatAdjust, and FillImage subtracts both margins
        /// from PageWidth to size pictures; they stay 0 until a Word report is started.
        /// </summary>
        public float LeftMargin { get; set; }
        public float RightMargin { get; set; }

        /// <summary>
        /// Keeps the three collaborators as passed, without null checks, and starts with
        /// _useAttribute false.
        /// </summary>
        public ReportEngine(ReportDataSource reportDataSource, ReportConfiguration reportConfiguration,
            BackgroundWorker generateReportBackGroundWorker)
        {
            _reportDataSource = reportDataSource;
            _reportConfiguration = reportConfiguration;
            _useAttribute = false;
            _generateReportBackGroundWorker = generateReportBackGroundWorker;
        }

        /// <summary>
        /// Deletes any earlier report files, then writes the Excel data file and the Word report in
        /// that order, threading the step counter through so progress continues across both. The
        /// step returned by WriteExcelDataFile becomes the Word starting step, e.g. startingStep 2
        /// with Excel enabled gives Word step 3.
        /// </summary>
        public void CreateReport(int startingStep, int totalSteps)
        {
            // Only an empty result from Global.DeleteReportFiles lets the writing go ahead; any
            // other value is shown as the message of a file-in-use dialog.
            string errorMessage = Global.DeleteReportFiles(_reportConfiguration);
            int curStep = startingStep;
            if (errorMessage == string.Empty)
            {
                curStep = WriteExcelDataFile(startingStep, totalSteps);
                WriteWordReport(curStep, totalSteps);
            }
            else
            {
                // On OK the whole method is re-entered with the original step numbers, so deletion
                // is tried again and each further OK adds one recursion level; on Cancel it
                // returns and no file is written.
                if (System.Windows.MessageBox.Show(errorMessage, "File is in use", MessageBoxButton.OKCancel) == MessageBoxResult.OK) { CreateReport(startingStep, totalSteps); }
            }
        }

        /// <summary>
        /// Copies the input and axis names from the type-level CER template onto each
        /// per-cost-object CER selection for the selected mapping; WriteSectionItems and
        /// WriteCERDataForThisCO later read these names from the selections. Template entries are
        /// matched by CostObjectDefinitionName, and nothing changes when either the template set or
        /// the per-object set for the selected mapping is missing.
        /// </summary>
        public void UpdateCERSelectionForCostObjects()
        {
            // Setting CER Selection Name (x-axis/y-axis) based on Mapping Name

            CERSelectionsForCostObjectType cerSelectionsForCostObjectType = _reportConfiguration.UserConfiguration.CERSelectionsForCostObjectTypes.FirstOrDefault(
                                                                            x => x.MappingName == _reportConfiguration.UserConfiguration.SelectMappingName);
            if (cerSelectionsForCostObjectType == null)
            {
                return;
            }
            // SingleOrDefault throws InvalidOperationException when two WBS selection sets share
            // the selected mapping name, unlike the FirstOrDefault used for the template above,
            // which simply takes the first.
            WbsCERSelectionForCostObject wbsCERSelectionForCostObject = _reportConfiguration.UserConfiguration.WBSCERSelectionForCostObjects.SingleOrDefault(
                                                                    x => x.MappingName == _reportConfiguration.UserConfiguration.SelectMappingName);
            if (wbsCERSelectionForCostObject != null)
            {
                UpdateCERSelectionByType(wbsCERSelectionForCostObject.CERSelectionForCostObjects, cerSelectionsForCostObjectType);
            }
        }

        /// <summary>
        /// Fixed step counts for the report stage by output choice: Excel and Word together give
        /// 10, Excel only 1, Word only 9, neither 0.
        /// </summary>
        public static int GetCreateReportTotalSteps(ReportConfiguration reportConfiguration)
        {
            int excelSheetTotalSteps = 10;

            if (reportConfiguration.UserConfiguration.Options.CreateExcelReport &&
                reportConfiguration.UserConfiguration.Options.CreateWordReport)
            {
                return excelSheetTotalSteps;
            }
            else if (reportConfiguration.UserConfiguration.Options.CreateExcelReport)
            {
                return 1;
            }
            else if (reportConfiguration.UserConfiguration.Options.CreateWordReport)
            {
                // Word-only total is one less than the combined count, 10 - 1 = 9.
                return (excelSheetTotalSteps - 1);
            }
            return 0;
        }

        /// <summary>
        /// Step budget for the data stage: 11 steps for mapping the data tables plus 9 for the
        /// report, 20 in all; no option changes it.
        /// </summary>
        public static int GetDataTotalSteps()
        {
            int mapDataTableTotalSteps = 11;
            int reportTotalSteps = 9;

            return mapDataTableTotalSteps + reportTotalSteps;
        }

        /// <summary>
        /// For every per-object selection, looks up the template entry with the same
        /// CostObjectDefinitionName and overwrites the nine name fields (input, x and y item and
        /// group, long and short forms); a null list is ignored.
        /// </summary>
        private void UpdateCERSelectionByType(List<CERSelectionForCostObject> cerSelectionForCostObject, CERSelectionsForCostObjectType cerSelectionsForCostObjectType)
        {
            if (cerSelectionForCostObject == null)
            {
                return;
            }
            foreach (CERSelectionForCostObject cerSelection in cerSelectionForCostObject)
            {
                CERSelectionForCostObjectType selectType = cerSelectionsForCostObjectType.CERSelectionForCostObjectTypes.FirstOrDefault(
                                                            x => x.CostObjectDefinitionName == cerSelection.CostObjectDefinitionName);
                // Selections whose definition has no template entry keep their current names.
                if (selectType != null)
                {
                    cerSelection.InputName = selectType.InputName;
                    cerSelection.XAxisItemName = selectType.XAxisItemName;
                    cerSelection.XAxisItemGroupName = selectType.XAxisItemGroupName;
                    cerSelection.YAxisItemName = selectType.YAxisItemName;
                    cerSelection.YAxisItemGroupName = selectType.YAxisItemGroupName;
                    cerSelection.XAxisItemShortName = selectType.XAxisItemShortName;
                    cerSelection.XAxisItemGroupShortName = selectType.XAxisItemGroupShortName;
                    cerSelection.YAxisItemShortName = selectType.YAxisItemShortName;
                    cerSelection.YAxisItemGroupShortName = selectType.YAxisItemGroupShortName;
                }
            }
        }

        /// <summary>
        /// Collects the ids of running processes with the given name; GetProcessesByName expects
        /// the name without the .exe extension and gives an empty array, hence an empty list, when
        /// none run.
        /// </summary>
        private List<int> GetProcessId(string processName)
        {
            List<int> list = new List<int>();
            System.Diagnostics.Process[] processes = System.Diagnostics.Process.GetProcessesByName(processName);
            for (int i = 0; i < processes.Length; i++)
            {
                list.Add(processes[i].Id);
            }
            return list;
        }

        // Write BOE raw data to BOE Data.xlsx
        private int WriteExcelDataFile(int startingStep, int totalSteps)
        {
            // Returns startingStep unchanged when Excel output is off, otherwise one higher after
            // saving, e.g. 3 becomes 4; CreateReport hands the result to WriteWordReport as its
            // first step.
            int curStep = startingStep;
            if (_reportConfiguration.UserConfiguration.Options.CreateExcelReport)
            {
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, CommonUtilities.GetProgressBarValue(curStep, totalSteps), CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Creating Excel File...");
                // Path, name and extension are joined by plain concatenation, so ReportPath must
                // already end with a directory separator.
                string xlsxFilePath = this._reportConfiguration.ReportPath + this._reportConfiguration.ReportName + NameDefinition.ExtensionExcel;
                // Saves the prepared in-memory workbook in Open XML workbook format; an exception
                // here leaves CreateReport before any Word work starts.
                _reportDataSource.Workbook.SaveAs(xlsxFilePath, FileFormat.OpenXMLWorkbook);
                curStep++;
            }
            return curStep;
        }

        /// <summary>
        /// Builds the Word document in a fixed order: summary, contents, mapping summary, report
        /// sections, optional input differences, appendix, then contents refresh and page numbers,
        /// and finally saves and closes. Each block reports progress before it runs and advances
        /// the step counter afterwards. Cleanup in finally releases the COM object and kills Word
        /// and Excel processes that were not running before, whether or not the build succeeded.
        /// </summary>
        private void WriteWordReport(int startingStep, int totalSteps)
        {
            // Returns before any Word instance is created or process ids are recorded, so the
            // finally cleanup does not run when Word output is off.
            if (!_reportConfiguration.UserConfiguration.Options.CreateWordReport)
            {
                return;
            }
            int curStep = startingStep;
            Word.Application wordApp = null;
            Word.Document wordDoc = null;
            try
            {
                // Snapshots are taken before new Word.Application, so the instance created below
                // is absent from them and counts as new in the finally block.
                _preExcelProcessIds = GetProcessId(NameDefinition.ProcessExcel);
                _preWordProcessIds = GetProcessId(NameDefinition.ProcessWord);

                // Starts a separate Word instance through COM interop; every writer below appends
                // to wordDoc, the new blank document.
                wordApp = new Word.Application();
                wordDoc = wordApp.Documents.Add();

                // Write Report Document Settings
                PreDocumentFormatAdjust(wordDoc);
                // Page width and margins are read after PreDocumentFormatAdjust and before any
                // content exists; FillImage later uses them to size pictures in transposed tables.
                this.PageWidth = wordDoc.PageSetup.PageWidth;
                this.LeftMargin = wordDoc.PageSetup.LeftMargin;
                this.RightMargin = wordDoc.PageSetup.RightMargin;
                
                // Add Doc Summary Information
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, CommonUtilities.GetProgressBarValue(curStep, totalSteps), CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file document summary...");
                WriteDocumentSummary(wordDoc);
                curStep++;

                // Add Doc Table of Contents
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, CommonUtilities.GetProgressBarValue(curStep, totalSteps), CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file table of contents...");
                AddTableOfContents(wordDoc);
                curStep++;
                
                // Add Mapping Summary
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, CommonUtilities.GetProgressBarValue(curStep, totalSteps), CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file mapping summary...");
                // WriteMappingSummary returns at once when the summary option is off, but the step
                // is still counted.
                WriteMappingSummary(wordDoc);
                GetItemActColumnDict();
                GetItemResColumnDict();
                curStep++;

                // Write Report Sections
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, CommonUtilities.GetProgressBarValue(curStep, totalSteps), CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file report sections...");
                // The section writers use curStep only in progress labels and do not advance it;
                // this method advances once for the whole block.
                WriteReportSections(wordDoc, curStep, totalSteps);
                curStep++;

                // Write Input Diff
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, CommonUtilities.GetProgressBarValue(curStep, totalSteps), CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file input difference...");
                // Input differences start on a new page and are written only when the option is
                // set, yet the step advances either way so the totals stay fixed.
                if (_reportConfiguration.UserConfiguration.Options.IncludeInputDiff)
                {
                    InsertPageBreak(wordDoc);
                    WriteInputDiff(wordDoc);
                }
                curStep++;


                // Write Appendix
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, CommonUtilities.GetProgressBarValue(curStep, totalSteps), CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file appendix...");
                WriteAppendix(wordDoc, curStep, totalSteps);
                curStep++;

                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, CommonUtilities.GetProgressBarValue(curStep, totalSteps), CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adjusting Word file format...");
                // Refreshing the table of contents has to wait until every heading has been
                // written, so that entries and page numbers cover the later sections too.
                PostDocumentFormatAdjust(wordDoc);
                curStep++;

                // Save Word Document
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, CommonUtilities.GetProgressBarValue(curStep, totalSteps), CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Saving Word file...");
                object fileName = _reportConfiguration.ReportPath + _reportConfiguration.ReportName + NameDefinition.ExtensionDOCX;
                // Word's SaveAs takes its arguments by reference, so the path is boxed into an
                // object variable first; it is built like the Excel path but with
                // NameDefinition.ExtensionDOCX.
                wordDoc.SaveAs(FileName: ref fileName);
                wordDoc.Close();
                // Quit passes SaveChanges false because the document was just saved and closed.
                wordApp.Quit(SaveChanges: false);
                curStep++;
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, CommonUtilities.GetProgressBarValue(curStep, totalSteps), CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Word file saved...");
            }
            finally
            {
                // Runs on success and failure alike: releasing the runtime callable wrapper drops
                // the COM reference, and the process comparison below removes any instance left
                // running, e.g. when an exception skipped Quit.
                if (null != wordApp)
                {
                    Marshal.ReleaseComObject(wordApp);
                    wordApp = null;
                }
                // Fresh lists are compared with the snapshots taken at the start; any id present
                // now but absent then is killed.
                List<int> curExcelProcessIds = GetProcessId(NameDefinition.ProcessExcel);
                List<int> curWordProcessIds = GetProcessId(NameDefinition.ProcessWord);
                KillProcess(_preExcelProcessIds, curExcelProcessIds);
                KillProcess(_preWordProcessIds, curWordProcessIds);
            }
        }

        /// <summary>
        /// Kills every process in curProcessIds whose id is not in preProcessIds, e.g. before {100,
        /// 200} and now {100, 200, 305} kills only 305.
        /// </summary>
        private void KillProcess(List<int> preProcessIds, List<int> curProcessIds)
        {
            foreach (int processId in curProcessIds)
            {
                if (!preProcessIds.Contains(processId))
                {
                    // GetProcessById throws ArgumentException if the process has exited since the
                    // list was taken, and that exception then leaves the finally block.
                    Process.GetProcessById(processId).Kill();
                }
            }
        }

        /// <summary>
        /// FromStream is called on a memory stream that is left open after the method returns,
        /// because GDI+ images need their source stream kept open for their whole lifetime.
        /// </summary>
        private System.Drawing.Image ByteArrayToImage(byte[] byteArray)
        {
            // Image.FromStream throws ArgumentException when the bytes are not a recognised image
            // format.
            MemoryStream ms = new MemoryStream(byteArray);
            return System.Drawing.Image.FromStream(ms);
        }

        /// <summary>
        /// Second pass after a table is filled: restores newlines and tabs that AdjustStringValue
        /// swapped for placeholders, then turns non-empty cells of the configured link column into
        /// hyperlinks. Both hash sets hold zero-based (row, column) pairs recorded while the text
        /// was written.
        /// </summary>
        private void UpdateTableValues(Word.Table table, HashSet<Tuple<int, int>> newLineHashSet, HashSet<Tuple<int, int>> tabHashSet, TableConfiguration tableConfiguration)
        {
            // Replace temporary values with newline or tab values
            foreach (Tuple<int, int> rowCol in newLineHashSet)
            {
                // Recorded coordinates are zero-based while Word cells are one-based, e.g. (0, 2)
                // becomes Cell(1, 3).
                int actualRow = rowCol.Item1 + 1;
                int actualCol = rowCol.Item2 + 1;

                Word.Range cell = table.Cell(actualRow, actualCol).Range;
                // The placeholder for \r\n is restored before the one for a lone \n, the mirror of
                // AdjustStringValue, so a text holding both comes back as it went in.
                cell.Text = cell.Text.Replace(NameDefinition.ReplaceStringNewline2, "\r\n");
                cell.Text = cell.Text.Replace(NameDefinition.ReplaceStringNewline, "\n");
            }
            foreach (Tuple<int, int> rowCol in tabHashSet)
            {
                int actualRow = rowCol.Item1 + 1;
                int actualCol = rowCol.Item2 + 1;

                Word.Range cell = table.Cell(actualRow, actualCol).Range;
                // Tab cells are kept in their own set, so a cell with both tabs and newlines is
                // visited by both loops.
                cell.Text = cell.Text.Replace(NameDefinition.ReplaceStringTab, "\t");
            }

            // Create link in appropriate column
            // Note: column count starts in 1
            if (tableConfiguration.ColumnIndexForBookmarkLink != -1 && tableConfiguration.ColumnIndexForBookmarkLink <= table.Columns.Count)
            {
                for (int row = 1; row <= table.Rows.Count; row++)
                {
                    // Do not need link in first row
                    if (row != 1)
                    {
                        Word.Range cell = table.Cell(row, tableConfiguration.ColumnIndexForBookmarkLink).Range;
                        // Cell text ends with Word's end-of-cell marker, which has to be stripped
                        // before testing for empty, since an empty cell still carries it.
                        string cellText = GetStripCellText(cell.Text);
                        if (cellText != string.Empty)
                        {
                            // Create bookmark within World document for current cell
                            string bookmarkName = this.GetValidBookmarkName(GetStripCellText(NameDefinition.LinkPrefix + cell.Text));

                            // The hyperlink address is the bookmark name built from LinkPrefix
                            // plus the cell text with dots turned into underscores, e.g. a cell
                            // 4.2.2 gives LinkPrefix followed by 4_2_2.
                            object address = bookmarkName;
                            object subAddress = Type.Missing;
                            object screenTip = Type.Missing;
                            object textToDisplay = Type.Missing;
                            object target = Type.Missing;
                            // Type.Missing leaves sub-address, screen tip, display text and target
                            // at Word's defaults.
                            cell.Hyperlinks.Add(cell, ref address, ref subAddress, ref screenTip, ref textToDisplay, ref target);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Applies a FormatAndStyle to a Word table. Each optional setting holds Missing.Value when
        /// unset and is then skipped, so the table style's own behaviour stays; paragraph alignment
        /// and AutoFitBehavior are applied unconditionally. A null table or configuration leaves
        /// the table untouched.
        /// </summary>
        private void SetTableFormatAndStyle(Word.Table table, FormatAndStyle formatAndStyle, Dictionary<Tuple<int, int>, System.Drawing.Image> coordinatesToImageDict = null)
        {
            // Reference the following link for full details about styles:
            // https://msdn.microsoft.com/en-us/library/office/ff193717.aspx

            // Note: Builtin table styles are:
            // Financial 1-3
            // Simple 1
            // Normal Table
            // Table Normal
            // Table Grid 1-8
            // Light Shading, Light Shading - Accent 1-6
            // Light List, Light List - Accent 1-6
            // Light Grid, Light Grid - Accent 1-6
            // Medium Shading 1, Medium Shading 1- Accent 1-6
            // Medium Shading 2, Medium Shading 2- Accent 1-6
            // Medium List 1, Medium List 1- Accent 1-6
            // Medium List 2, Medium List 2- Accent 1-6
            // Medium Grid 1, Medium Grid 1- Accent 1-6
            // Medium Grid 2, Medium Grid 2 Accent 1-6
            // Medium Grid 3, Medium Grid 3 - Accent 1-6
            // Dark List, Dark List - Accent 1-6
            // Colorful Shading, Colorful Shading - Accent 1-6
            // Colorful List, Colorful List - Accent 1-6
            // Colored Grid, Colored Grid - Accent 1-6
            // TOC 1-9
            // Table List 1-8

            if (table == null || formatAndStyle == null)
            {
                return;
            }
            // Missing.Value is one shared instance, so the != tests below are reference
            // comparisons that pick out exactly the settings left unset.
            object defaultValue = System.Reflection.Missing.Value;
            if (formatAndStyle.StyleName != defaultValue)
            {
                object styleNameValue = formatAndStyle.StyleName;  // Note: Try "List Paragraph" for style name 
                table.set_Style(ref styleNameValue);
            }
            // Rows[1] is the first row, since Word collections are one-based; HeadingFormat marks
            // it as a heading row repeated at the top of each page, and the count check avoids
            // indexing an empty table.
            if (formatAndStyle.HeadingFormat != defaultValue && table.Rows.Count > 0)
            {
                table.Rows[1].HeadingFormat = (int)formatAndStyle.HeadingFormat;
            }
            if (formatAndStyle.ApplyStyleHeadingRows != defaultValue)
            {
                table.ApplyStyleHeadingRows = (bool)formatAndStyle.ApplyStyleHeadingRows;
            }
            if (formatAndStyle.ApplyStyleLastRow != defaultValue)
            {
                table.ApplyStyleLastRow = (bool)formatAndStyle.ApplyStyleLastRow;
            }
            if (formatAndStyle.ApplyStyleFirstColumn != defaultValue)
            {
                table.ApplyStyleFirstColumn = (bool)formatAndStyle.ApplyStyleFirstColumn;
            }
            if (formatAndStyle.ApplyStyleLastColumn != defaultValue)
            {
                table.ApplyStyleLastColumn = (bool)formatAndStyle.ApplyStyleLastColumn;
            }
            if (formatAndStyle.ApplyStyleRowBands != defaultValue)
            {
                table.ApplyStyleRowBands = (bool)formatAndStyle.ApplyStyleRowBands;
            }
            if (formatAndStyle.ApplyStyleColumnBands != defaultValue)
            {
                table.ApplyStyleColumnBands = (bool)formatAndStyle.ApplyStyleColumnBands;
            }
            if (formatAndStyle.AllowAutoFit != defaultValue)
            {
                table.AllowAutoFit = (bool)formatAndStyle.AllowAutoFit;
            }
            if (formatAndStyle.AllowPageBreaks != defaultValue)
            {
                table.AllowPageBreaks = (bool)formatAndStyle.AllowPageBreaks;
            }
            table.Range.ParagraphFormat.Alignment = formatAndStyle.ParagraphAlignment;
            // Columns.AutoFit runs only when the setting is both set and true; a boxed false is
            // skipped like an unset value.
            if (formatAndStyle.AutoFitColumns != defaultValue && (bool)formatAndStyle.AutoFitColumns)
            {
                table.Columns.AutoFit();
            }
            // AutoFitBehavior is applied last, after any column autofit, whatever the other
            // settings are.
            table.AutoFitBehavior(formatAndStyle.AutoFitBehavior);

            // Cells listed as image cells get a white background, overriding the table style's
            // shading; keys are zero-based and shifted to Word's one-based cells.
            if (coordinatesToImageDict != null)
            {
                foreach (KeyValuePair<Tuple<int, int>, System.Drawing.Image> cellAndImagepair in coordinatesToImageDict)
                {
                    int actualRow = cellAndImagepair.Key.Item1 + 1;
                    int actualCol = cellAndImagepair.Key.Item2 + 1;
                    table.Cell(actualRow, actualCol).Range.Shading.BackgroundPatternColor = Word.WdColor.wdColorWhite;
                }
            }
        }

        /// <summary>
        /// Writes the summary table for the whole report on a new page under a Heading1 title. With
        /// a mapping the bottom total row is labelled with the mapping-item name and the title
        /// names the mapping summary; without one the label and title switch to the cost-object
        /// forms.
        /// </summary>
        private void WriteMappingSummary(Word.Document document)
        {
            if (!_reportConfiguration.UserConfiguration.Options.ShowSummaryInWordReport)
            {
                return;
            }
            this.InsertPageBreak(document);

            DataTable dataTable = DataEngine.GetMappingReportTable(true, _reportDataSource, _reportConfiguration);
            // The table is fetched before the branch; only the total-row label and the title
            // change with the mapping choice.
            if (_reportConfiguration.UserConfiguration.HasMapping())
            {
                CommonUtilities.AddBottomTotalRow(dataTable, NameDefinition.MappingItemName);
                this.InsertLine(document, NameDefinition.SummaryofMapping ?? "", Global.Heading1Style);
            }
            else
            {
                // Note: Mapping not used
                CommonUtilities.AddBottomTotalRow(dataTable, NameDefinition.CostObjectName);
                this.InsertLine(document, NameDefinition.SummaryofPBS ?? "", Global.Heading1Style);
            }

            // A fresh TableConfiguration keeps every table option at its defaults.
            TableConfiguration mappingItemTableConfiguration = new TableConfiguration();
            this.WriteTable(document, dataTable, mappingItemTableConfiguration);
        }

        /// <summary>
        /// Key-to-label pairs for the cost-object summary passed to CommonUtilities.AdjustColumns:
        /// keys come from the configuration's cost-object, labor and cost column names, labels pair
        /// labor with hours and cost with the currency symbol. The collection initializer calls
        /// Add, so two equal keys would throw ArgumentException.
        /// </summary>
        public Dictionary<string, string> GetCostObjectSummaryColumnDict()
        {
            return new Dictionary<string, string> {
                { _reportConfiguration.GetCostObjectColName(), NameDefinition.CostObjectName },
                { _reportConfiguration.GetLaborColName(), NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours) },
                { _reportConfiguration.GetCostColName(), NameDefinition.GetItemWithUnit(NameDefinition.Cost, _reportConfiguration.CurrencySymbol) }
            };
        }

        /// <summary>
        /// Same shape for the mapping-item summary, keyed by the fixed activity-name, labor and
        /// cost columns that GetSummaryTable produces when a mapping is in use.
        /// </summary>
        public Dictionary<string, string> GetMappingItemColumnDict()
        {
            return new Dictionary<string, string> {
                { NameDefinition.ActivityName, NameDefinition.MappingItemName },
                { NameDefinition.Labor, NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours) },
                { NameDefinition.Cost, NameDefinition.GetItemWithUnit(NameDefinition.Cost, _reportConfiguration.CurrencySymbol) }
            };
        }

        /// <summary>
        /// Column pairs for activity summaries. The ActivityID entry comes first and only when the
        /// configuration does not group by name; with a mapping the fixed labor and cost columns
        /// follow, without one the configuration's labor column and TotalCost.
        /// </summary>
        public Dictionary<string, string> GetItemActColumnDict()
        {
            Dictionary<string, string> summaryActColumnDict = new Dictionary<string, string>();
            if (!_reportConfiguration.GroupByName)
            {
                summaryActColumnDict.Add(NameDefinition.ActivityID, NameDefinition.ActivityID);
            }
            if (_reportConfiguration.UserConfiguration.HasMapping())
            {
                summaryActColumnDict.Add(NameDefinition.ActivityName, NameDefinition.ActivityName);
                summaryActColumnDict.Add(NameDefinition.Labor, NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours));
                summaryActColumnDict.Add(NameDefinition.Cost, NameDefinition.GetItemWithUnit(NameDefinition.Cost, _reportConfiguration.CurrencySymbol));
            }
            else
            {
                // Note: Mapping not used
                summaryActColumnDict.Add(NameDefinition.Activity, NameDefinition.ActivityName);
                // Without a mapping the labor key is the configuration's labor column, the same
                // one GetSummaryTable sums in that case.
                summaryActColumnDict.Add(_reportConfiguration.GetLaborColName(), NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours));
                summaryActColumnDict.Add(NameDefinition.TotalCost, NameDefinition.GetItemWithUnit(NameDefinition.Cost, _reportConfiguration.CurrencySymbol));
            }
            return summaryActColumnDict;
        }

        /// <summary>
        /// Resource counterpart of GetItemActColumnDict: ResourceID comes first unless grouping by
        /// name, and with a mapping the mapping-item name column is labelled as the resource name.
        /// </summary>
        public Dictionary<string, string> GetItemResColumnDict()
        {
            Dictionary<string, string> summaryResColumnDict = new Dictionary<string, string>();
            if (!_reportConfiguration.GroupByName)
            {
                summaryResColumnDict.Add(NameDefinition.ResourceID, NameDefinition.ResourceID);
            }
            if (_reportConfiguration.UserConfiguration.HasMapping())
            {
                // Under a mapping resource rows are keyed by the mapping-item name column, the
                // same column GetGroupByColName(false) groups resources by.
                summaryResColumnDict.Add(NameDefinition.MappingItemName, NameDefinition.ResourceName);
                summaryResColumnDict.Add(NameDefinition.Labor, NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours));
                summaryResColumnDict.Add(NameDefinition.Cost, NameDefinition.GetItemWithUnit(NameDefinition.Cost, _reportConfiguration.CurrencySymbol));
            }
            else
            {
                // Note: Mapping not used
                summaryResColumnDict.Add(NameDefinition.Resource, NameDefinition.ResourceName);
                summaryResColumnDict.Add(_reportConfiguration.GetLaborColName(), NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours));
                summaryResColumnDict.Add(NameDefinition.TotalCost, NameDefinition.GetItemWithUnit(NameDefinition.Cost, _reportConfiguration.CurrencySymbol));
            }
            return summaryResColumnDict;
        }

        /// <summary>
        /// Variant of WriteReportSections that always uses WriteNewReportSection and, in the
        /// attribute branch, splits each attribute group into one subsection per activity id
        /// whatever the cost-driver option. Sections are collected into an OrderedDictionary and
        /// written in the order they were added.
        /// </summary>
        private void WriteNewReportSections(Word.Document document, int curStep, int totalSteps)
        {
            // Reset at the start so only the attribute branch below leaves it true.
            _useAttribute = false;
            string reportType = _reportConfiguration.UserConfiguration.Options.ReportType;
            List<string> coIdList = new List<string>();
            OrderedDictionary odReportSections = new OrderedDictionary();
            if (reportType == Global.ReportType.CostObject)
            {
                // Note: System.Collections.Specialized.OrderedDictionary is used to preserve item order

                // Create OrderedDictionary where key is CO (DefUniqueId, DefName) and value is associated rows and
                // Insert as CO DefUniqueId is currently not included in just the activity/resource level table (Bug)
                foreach (string coUniqueId in DataEngine.GetDistinctColumnValues<string>(_reportDataSource.MainDataTable, NameDefinition.CostObjectID))
                {
                    // DataEngine.GetRows supplies all main-table rows for this cost object id; the
                    // section name comes from the first of them, since several cost objects may
                    // share a name but not an id.
                    IEnumerable<DataRow> rows = DataEngine.GetRows<string>(_reportDataSource.MainDataTable, NameDefinition.CostObjectID, coUniqueId);
                    if (rows.Any())
                    {
                        // Note: Multiple CO with same name might exist
                        string coName = rows.First()[NameDefinition.CostObject].ToString();
                        // Note: Mapping Id may not exist
                        odReportSections.Add(new Tuple<string, string>(coUniqueId, coName), rows);
                    }
                }
                // OrderedDictionary enumerates in insertion order, so sections come out in the
                // order their ids were added above.
                IDictionaryEnumerator reportSectionEnumerator = odReportSections.GetEnumerator();
                while (reportSectionEnumerator.MoveNext())
                {
                    // coIdList starts empty for each section.
                    coIdList.Clear();
                    // Insert title
                    // Write activity or resource summary section which contains the CERs
                    WriteNewReportSection(document, reportSectionEnumerator, coIdList, true, true, _reportConfiguration.UserConfiguration.Options.ShowSummaryInWordReport, true, curStep, totalSteps);
                }
            }
            else if (reportType == Global.ReportType.MappingId)
            {
                foreach (string mappingUniqueId in DataEngine.GetDistinctColumnValues<string>(_reportDataSource.ResourceMappingDataTable, NameDefinition.MappingItemID))
                {
                    IEnumerable<DataRow> rows = DataEngine.GetRows<string>(_reportDataSource.ResourceMappingDataTable, NameDefinition.MappingItemID, mappingUniqueId);
                    if (rows.Any())
                    {
                        string mappingName = rows.First()[NameDefinition.MappingItemName].ToString();
                        odReportSections.Add(new Tuple<string, string>(mappingUniqueId, mappingName), rows);
                    }
                }
                IDictionaryEnumerator reportSectionEnumerator = odReportSections.GetEnumerator();
                while (reportSectionEnumerator.MoveNext())
                {
                    coIdList.Clear();
                    // Insert title
                    // Write activity or resource summary section which contains the CERs
                    WriteNewReportSection(document, reportSectionEnumerator, coIdList, true, true, _reportConfiguration.UserConfiguration.Options.ShowSummaryInWordReport, true, curStep, totalSteps);
                }
            }
            else
            {
                // Any other report type names a column of the mapping-structure attributes table,
                // and one heading section is built per distinct value in that column.
                _useAttribute = true;
                // Without attribute data no section is written, though _useAttribute has already
                // been set.
                if (_reportDataSource.MappingStructureAttributesDataTable == null)
                {
                    return;
                }
                // Loop through each defining attribute name (i.e. Level1, Level2, Level3, Level4, Level5)
                foreach (string attributeValue in DataEngine.GetDistinctColumnValues<string>(_reportDataSource.MappingStructureAttributesDataTable, reportType))
                {
                    // Retrieve all rows that have the chosen top level mapping id (e.g. Level2 for mapping) defining attribute name (e.g. Level1)   
                    EnumerableRowCollection<DataRow> rows = _reportDataSource.MappingStructureAttributesDataTable.AsEnumerable().Where(r => r.Field<string>(reportType).ToString() == attributeValue);
                    if (rows.Any())
                    {
                        coIdList.Clear();
                        // Note: attributeValue is the canonicalized equivalent for the top mapping Id
                        // Get the related mapping id name for first row related to this attribute (e.g. 4.2.2)
                        // Note: Also attribute value may describe two mapping ids that both have activities mapped to them
                        string topMappingItemId = rows.First()[NameDefinition.MappingItemID].ToString();
                        // The first attribute row's mapping id gives the section title; when that
                        // id has no row in the resource-mapping table the attribute value is
                        // skipped.
                        DataRow mappingIdRow = _reportDataSource.ResourceMappingDataTable.AsEnumerable().FirstOrDefault(r => r.Field<string>(NameDefinition.MappingItemID).ToString() == topMappingItemId);
                        if (mappingIdRow == null)
                        {
                            continue;
                        }
                        string mappingIdName = mappingIdRow[NameDefinition.MappingItemName].ToString();

                        // Find all the mapping ids/ids that descend from this top mapping id
                        // odSectionReportSections contains 1 to many
                        // Key: Tuple<string, string> (Mapping Item Id, Mapping Item Name)
                        // Value: IEnumerable<DataRow>
                        List<DataRow> odSectionReportSections = new List<DataRow>();
                        foreach (DataRow attributeRow in rows)
                        {
                            string mappingId = attributeRow[NameDefinition.MappingItemID].ToString();
                            // Collects the resource-mapping rows of every mapping id under this
                            // attribute value into one list, which serves both the heading section
                            // and the subsections.
                            IEnumerable<DataRow> foundRows = DataEngine.GetRows<string>(_reportDataSource.ResourceMappingDataTable, NameDefinition.MappingItemID, mappingId)
                                .Where(r => r[NameDefinition.CostObjectID] != DBNull.Value || !string.IsNullOrWhiteSpace(r[NameDefinition.CostObjectID].ToString()));
                            if (foundRows.Any())
                            {
                                odSectionReportSections.AddRange(foundRows);
                            }
                        }
                        // An attribute value with no mapped rows produces no heading.
                        if (odSectionReportSections.Count == 0)
                        {
                            continue;
                        }
                        // The dictionary holds just this one heading entry, written with a null
                        // coIdList so only the title and summaries appear; it is then cleared and
                        // refilled with subsections.
                        odReportSections.Add(new Tuple<string, string>(attributeValue, mappingIdName), odSectionReportSections);

                        IDictionaryEnumerator reportSectionEnumerator = odReportSections.GetEnumerator();
                        while (reportSectionEnumerator.MoveNext())
                        {
                            // Insert page break
                            // Insert title
                            // Write activity or resource summary section
                            WriteNewReportSection(document, reportSectionEnumerator, null, true, true, _reportConfiguration.UserConfiguration.Options.ShowSummaryInWordReport, false, curStep, totalSteps);
                        }
                        odReportSections.Clear();

                        // Process rows for this mapping id
                        // Add product section header (this only includes the sums)
                        // Report section.CostActivityIdToActivitiesTable contains 1 to many
                        // Key: Tuple<string, string> (CostObjectID, CostObjectName)
                        // Value: IEnumerable<DataRow> which correspond to activities   
                        DataTable dtMappingIdRows = odSectionReportSections.CopyToDataTable<DataRow>();
                        // Subsections here are keyed by activity id, with a fixed label as the
                        // name, because no title is written for them.
                        foreach (string activityId in DataEngine.GetDistinctColumnValues<string>(dtMappingIdRows, NameDefinition.ActivityID))
                        {
                            IEnumerable<DataRow> rowsBasedOnActId = DataEngine.GetRows<string>(dtMappingIdRows, NameDefinition.ActivityID, activityId);
                            if (rowsBasedOnActId.Any())
                            {
                                string actName = _reportConfiguration.UserConfiguration.HasMapping() ? NameDefinition.ActivityName : NameDefinition.Activity;
                                odReportSections.Add(new Tuple<string, string>(activityId, actName), rowsBasedOnActId);
                            }
                        }
                        // Subsections get no page break, title or summary; each writes the item
                        // details for its activity's rows.
                        reportSectionEnumerator = odReportSections.GetEnumerator();
                        while (reportSectionEnumerator.MoveNext())
                        {
                            // Write activity or resource summary section
                            WriteNewReportSection(document, reportSectionEnumerator, coIdList, false, false, false, true, curStep, totalSteps);
                        }
                        odReportSections.Clear();
                    }
                }
            }
        }

        /// <summary>
        /// Writes the body sections according to the report type: one section per cost object, one
        /// per mapping item, or for attribute levels one heading section per attribute value
        /// followed by subsections per activity or per cost object. Each section reaches
        /// WriteReportSection through an enumerator positioned on its entry, whose key is (id,
        /// name) and whose value is the section's rows.
        /// </summary>
        private void WriteReportSections(Word.Document document, int curStep, int totalSteps)
        {
            _useAttribute = false;
            string reportType = _reportConfiguration.UserConfiguration.Options.ReportType;
            List<string> coIdList = new List<string>();
            OrderedDictionary odReportSections = new OrderedDictionary();
            if (reportType == Global.ReportType.CostObject)
            {
                // Note: System.Collections.Specialized.OrderedDictionary is used to preserve item order

                // Create OrderedDictionary where key is CO (DefUniqueId, DefName) and value is associated rows and
                // Insert as CO DefUniqueId is currently not included in just the activity/resource level table (Bug)
                foreach (string coUniqueId in DataEngine.GetDistinctColumnValues<string>(_reportDataSource.MainDataTable, NameDefinition.CostObjectID))
                {
                    // Rows are read from the main data table, so each cost-object section holds
                    // every activity and resource row of that cost object.
                    IEnumerable<DataRow> rows = DataEngine.GetRows<string>(_reportDataSource.MainDataTable, NameDefinition.CostObjectID, coUniqueId);
                    if (rows.Any())
                    {
                        // Note: Multiple CO with same name might exist
                        string coName = rows.First()[NameDefinition.CostObject].ToString();
                        // Note: Mapping Id may not exist
                        odReportSections.Add(new Tuple<string, string>(coUniqueId, coName), rows);
                    }
                }
                IDictionaryEnumerator reportSectionEnumerator = odReportSections.GetEnumerator();
                while (reportSectionEnumerator.MoveNext())
                {
                    // coIdList starts empty for each section, so WriteSectionItems treats every
                    // cost object as new in each section.
                    coIdList.Clear();
                    // Insert title
                    // Write activity or resource summary section which contains the CERs
                    WriteReportSection(document, reportSectionEnumerator, coIdList, true, true, _reportConfiguration.UserConfiguration.Options.ShowSummaryInWordReport, true, curStep, totalSteps);
                }
            }
            else if (reportType == Global.ReportType.MappingId)
            {
                // Mapping sections read the resource-mapping table instead and are titled with the
                // mapping-item name from their first row.
                foreach (string mappingUniqueId in DataEngine.GetDistinctColumnValues<string>(_reportDataSource.ResourceMappingDataTable, NameDefinition.MappingItemID))
                {
                    IEnumerable<DataRow> rows = DataEngine.GetRows<string>(_reportDataSource.ResourceMappingDataTable, NameDefinition.MappingItemID, mappingUniqueId);
                    if (rows.Any())
                    {
                        string mappingName = rows.First()[NameDefinition.MappingItemName].ToString();
                        odReportSections.Add(new Tuple<string, string>(mappingUniqueId, mappingName), rows);
                    }
                }
                // Each section starts on a new page with a Heading1 title and, when
                // ShowSummaryInWordReport is on, its summaries.
                IDictionaryEnumerator reportSectionEnumerator = odReportSections.GetEnumerator();
                while (reportSectionEnumerator.MoveNext())
                {
                    coIdList.Clear();
                    // Insert title
                    // Write activity or resource summary section which contains the CERs
                    WriteReportSection(document, reportSectionEnumerator, coIdList, true, true, _reportConfiguration.UserConfiguration.Options.ShowSummaryInWordReport, true, curStep, totalSteps);
                }
            }
            else
            {
                // Attribute sections set _useAttribute, which WriteActivity reads when choosing
                // the activity heading level.
                _useAttribute = true;
                // Returns without writing anything when the attribute table is absent.
                if (_reportDataSource.MappingStructureAttributesDataTable == null)
                {
                    return;
                }
                // Loop through each defining attribute name (i.e. Level1, Level2, Level3, Level4, Level5)
                foreach (string attributeValue in DataEngine.GetDistinctColumnValues<string>(_reportDataSource.MappingStructureAttributesDataTable, reportType))
                {
                    // Retrieve all rows that have the chosen top level mapping id (e.g. Level2 for mapping) defining attribute name (e.g. Level1)   
                    EnumerableRowCollection<DataRow> rows = _reportDataSource.MappingStructureAttributesDataTable.AsEnumerable().Where(r => r.Field<string>(reportType).ToString() == attributeValue);
                    // Each distinct value of the chosen level column becomes one section; the rows
                    // carrying it may point at several mapping ids.
                    if (rows.Any())
                    {
                        coIdList.Clear();
                        // Note: attributeValue is the canonicalized equivalent for the top mapping Id
                        // Get the related mapping id name for first row related to this attribute (e.g. 4.2.2)
                        // Note: Also attribute value may describe two mapping ids that both have activities mapped to them
                        string topMappingItemId = rows.First()[NameDefinition.MappingItemID].ToString();
                        DataRow mappingIdRow = _reportDataSource.ResourceMappingDataTable.AsEnumerable().FirstOrDefault(r => r.Field<string>(NameDefinition.MappingItemID).ToString() == topMappingItemId);
                        // A missing mapping row skips only this attribute value; the attribute
                        // values after it are still written.
                        if (mappingIdRow == null)
                        {
                            continue;
                        }
                        string mappingIdName = mappingIdRow[NameDefinition.MappingItemName].ToString();

                        // Find all the mapping ids/ids that descend from this top mapping id
                        // odSectionReportSections contains 1 to many
                        // Key: Tuple<string, string> (Mapping Item Id, Mapping Item Name)
                        // Value: IEnumerable<DataRow>
                        List<DataRow> odSectionReportSections = new List<DataRow>();
                        foreach (DataRow attributeRow in rows)
                        {
                            string mappingId = attributeRow[NameDefinition.MappingItemID].ToString();
                            // Resource-mapping rows of each mapping id under the attribute value
                            // are gathered in attribute-row order.
                            IEnumerable<DataRow> foundRows = DataEngine.GetRows<string>(_reportDataSource.ResourceMappingDataTable, NameDefinition.MappingItemID, mappingId)
                                .Where(r => r[NameDefinition.CostObjectID] != DBNull.Value || !string.IsNullOrWhiteSpace(r[NameDefinition.CostObjectID].ToString()));
                            if (foundRows.Any())
                            {
                                odSectionReportSections.AddRange(foundRows);
                            }
                        }
                        // Attribute values whose mapping ids have no rows produce no section and
                        // no heading.
                        if (odSectionReportSections.Count == 0)
                        {
                            continue;
                        }
                        // Keyed by (attribute value, mapping name), so the title shows the
                        // attribute value followed by the mapping item's name.
                        odReportSections.Add(new Tuple<string, string>(attributeValue, mappingIdName), odSectionReportSections);

                        // A null coIdList makes WriteReportSection stop after title and summaries,
                        // leaving the item details to the subsections below.
                        IDictionaryEnumerator reportSectionEnumerator = odReportSections.GetEnumerator();
                        while (reportSectionEnumerator.MoveNext())
                        {
                            // Insert page break
                            // Insert title
                            // Write activity or resource summary section
                            WriteReportSection(document, reportSectionEnumerator, null, true, true, _reportConfiguration.UserConfiguration.Options.ShowSummaryInWordReport, false, curStep, totalSteps);
                        }
                        // Cleared so the same dictionary can hold the subsections of this
                        // attribute value.
                        odReportSections.Clear();

                        // Process rows for this mapping id
                        // Add product section header (this only includes the sums)
                        // Report section.CostActivityIdToActivitiesTable contains 1 to many
                        // Key: Tuple<string, string> (CostObjectID, CostObjectName)
                        // Value: IEnumerable<DataRow> which correspond to activities   
                        DataTable dtMappingIdRows = odSectionReportSections.CopyToDataTable<DataRow>();
                        // Single-driver reports split the group by activity id, labelled with the
                        // activity column name; otherwise it is split by cost object id, labelled
                        // with the cost-object column name. The label is not printed, since
                        // subsections get no title.
                        if (_reportConfiguration.UserConfiguration.Options.CostDrivers == NameDefinition.SingleCostDriver)
                        {
                            foreach (string activityId in DataEngine.GetDistinctColumnValues<string>(dtMappingIdRows, NameDefinition.ActivityID))
                            {
                                IEnumerable<DataRow> rowsBasedOnActId = DataEngine.GetRows<string>(dtMappingIdRows, NameDefinition.ActivityID, activityId);
                                if (rowsBasedOnActId.Any())
                                {
                                    odReportSections.Add(new Tuple<string, string>(activityId, _reportConfiguration.GetActivityColName()), rowsBasedOnActId);
                                }
                            }
                        }
                        else
                        {
                            // Note: Multiple Cost Driver is Default
                            foreach (string coid in DataEngine.GetDistinctColumnValues<string>(dtMappingIdRows, NameDefinition.CostObjectID))
                            {
                                IEnumerable<DataRow> rowsBasedOnActId = DataEngine.GetRows<string>(dtMappingIdRows, NameDefinition.CostObjectID, coid);
                                if (rowsBasedOnActId.Any())
                                {
                                    odReportSections.Add(new Tuple<string, string>(coid, _reportConfiguration.GetCostObjectColName()), rowsBasedOnActId);
                                }
                            }
                        }
                        reportSectionEnumerator = odReportSections.GetEnumerator();
                        while (reportSectionEnumerator.MoveNext())
                        {
                            // No page break, title or summary; coIdList is shared by these
                            // subsections and cleared only per attribute value, so in
                            // single-driver mode WriteSectionItems treats a cost object first met
                            // in one subsection as already started in the next.
                            WriteReportSection(document, reportSectionEnumerator, coIdList, false, false, false, true, curStep, totalSteps);
                        }
                        // Cleared so the next attribute value starts with an empty dictionary.
                        odReportSections.Clear();
                    }
                }
            }
        }

        /// <summary>
        /// Writes one section from the enumerator's current entry: optional page break, title and
        /// description, summaries chosen by cost-driver mode, then the item details. It returns
        /// having written nothing when the activity or resource summary is null, which
        /// GetSummaryTable gives when every group sums to zero labor and zero cost. Only the
        /// MultipleCostDriver and SingleCostDriver option values write anything beyond the title.
        /// </summary>
        private void WriteReportSection(Word.Document document,
            IDictionaryEnumerator reportSectionEnumerator, List<string> coIdList,
            bool insertPageBreak, bool writeSectionTitle, bool writeActResSummary, bool writeItems,
            int curStep, int totalSteps)
        {
            Tuple<string, string> key = (Tuple<string, string>)reportSectionEnumerator.Key;
            string reportSectionId = key.Item1;
            string reportSectionName = key.Item2;
            // CopyToDataTable throws on an empty sequence; WriteReportSections adds a section only
            // after checking that its rows are not empty.
            DataTable sectionDataTable = ((IEnumerable<DataRow>)reportSectionEnumerator.Value).CopyToDataTable<DataRow>();
            // Three summaries are built up front: grouped by activity, by resource, and by the
            // configuration's cost-object column.
            DataTable activitySummaryForThisSection = GetSummaryTable(sectionDataTable, GetGroupByColName(true));
            DataTable resourceSummaryForThisSection = GetSummaryTable(sectionDataTable, GetGroupByColName(false));
            DataTable coUniqueIdSummaryForThisSection = GetSummaryTable(sectionDataTable, _reportConfiguration.GetCostObjectColName());
            if (activitySummaryForThisSection == null || resourceSummaryForThisSection == null)
            {
                return;
            }

            if (insertPageBreak)
            {
                this.InsertPageBreak(document);
            }

            if (writeSectionTitle)
            {
                if (insertPageBreak)
                {
                    // A section that starts a page gets a Heading1 title, otherwise Heading2, e.g.
                    // the report label, a colon, then id and name.
                    this.InsertLine(document, NameDefinition.BOEReport + ": " + reportSectionId + " " + reportSectionName, Global.Heading1Style);
                }
                else
                {
                    this.InsertLine(document, NameDefinition.BOEReport + ": " + reportSectionId + " " + reportSectionName, Global.Heading2Style);
                }

                // Looks up the section's description attribute by its id; nothing is written when
                // it has none.
                this.WriteAttribute(document, Global.MappingAttributes.Description, reportSectionId);
            }

            // Write summary based on cost driver type
            if (_reportConfiguration.UserConfiguration.Options.CostDrivers == NameDefinition.MultipleCostDriver)
            {
                if (writeSectionTitle)
                {
                    if (writeActResSummary)
                    {
                        if (_reportConfiguration.UserConfiguration.HasMapping())
                        {
                            // Works on a copy, so whatever WriteMappingSectionSummary does to its
                            // table does not reach activitySummaryForThisSection.
                            this.WriteMappingSectionSummary(document, activitySummaryForThisSection.Copy());
                        }
                        // coUniqueIdSummaryForThisSection may be null here;
                        // WriteCostObjectSectionSummary returns at once in that case.
                        this.WriteCostObjectSectionSummary(document, coUniqueIdSummaryForThisSection);
                    }
                }

                // Items need a non-null coIdList; heading sections pass null and stop here.
                if (writeItems && coIdList != null)
                {
                    // Write the section activities, resources, and CERs
                    // Note: merge uses unique Cost Object id and this allows for duplicate Cost Object names
                    this.WriteNewSectionItems(document, sectionDataTable, coIdList, curStep, totalSteps);
                }
            }
            else if (_reportConfiguration.UserConfiguration.Options.CostDrivers == NameDefinition.SingleCostDriver)
            {
                if (writeSectionTitle)
                {

                    if (writeActResSummary)
                    {
                        // Both summaries share one bar value; only the label changes between them.
                        int progressValue = CommonUtilities.GetProgressBarValue(curStep, totalSteps);
                        string progressString = CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file report section " + reportSectionId + " " + reportSectionName + " activity summary";
                        Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, progressString);
                        this.WriteSectionSummary(document, activitySummaryForThisSection, true);
                        progressString = CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file report section " + reportSectionId + " " + reportSectionName + " resources summary";
                        Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, progressString);
                        this.WriteSectionSummary(document, resourceSummaryForThisSection, false);
                    }

                }

                // Single-driver mode uses WriteSectionItems, which reads and fills coIdList to
                // track cost objects already handled.
                if (writeItems && coIdList != null)
                {
                    // Write the section activities, resources, and CERs
                    // Note: merge uses unique Cost Object id and this allows for duplicate Cost Object names
                    this.WriteSectionItems(document, sectionDataTable, coIdList, curStep, totalSteps);
                }
            }
        }

        /// <summary>
        /// Section writer used by WriteNewReportSections. Unlike WriteReportSection it ignores the
        /// cost-driver option: summaries are the mapping summary (mapping only) and a cost-object
        /// summary grouped by the cost-object name column, and items always go through
        /// WriteNewSectionItems.
        /// </summary>
        private void WriteNewReportSection(Word.Document document,
            IDictionaryEnumerator reportSectionEnumerator, List<string> coIdList,
            bool insertPageBreak, bool writeSectionTitle, bool writeSummary, bool writeItems,
            int curStep, int totalSteps)
        {
            Tuple<string, string> key = (Tuple<string, string>)reportSectionEnumerator.Key;
            string reportSectionId = key.Item1;
            string reportSectionName = key.Item2;

            // Note: reportSectionId for act/res report writing is the unique id
            // Note: reportSectionId for co report writing is the unique co id
            // Note: IEnumerable<DataRow> for act/res report writing contains act and res for multiple co's. We want the exact co (but name may be repeated)
            // Note: IEnumerable<DataRow> for co report writing contains only rows for that exact co

            DataTable sectionDataTable = ((IEnumerable<DataRow>)reportSectionEnumerator.Value).CopyToDataTable<DataRow>();
            DataTable activitySummaryForThisSection = GetSummaryTable(sectionDataTable, GetGroupByColName(true));
            DataTable resourceSummaryForThisSection = GetSummaryTable(sectionDataTable, GetGroupByColName(false));
            // Returns before any output when either summary is null, i.e. when all groups sum to
            // zero.
            if (activitySummaryForThisSection == null || resourceSummaryForThisSection == null)
            {
                return;
            }

            if (insertPageBreak)
            {
                this.InsertPageBreak(document);
            }

            if (writeSectionTitle)
            {
                if (insertPageBreak)
                {
                    this.InsertLine(document, NameDefinition.BOEReport + ": " + reportSectionId + " " + reportSectionName, Global.Heading1Style);
                }
                else
                {
                    this.InsertLine(document, NameDefinition.BOEReport + ": " + reportSectionId + " " + reportSectionName, Global.Heading2Style);
                }

                this.WriteAttribute(document, Global.MappingAttributes.Description, reportSectionId);

                if (writeSummary)
                {
                    if (_reportConfiguration.UserConfiguration.HasMapping())
                    {
                        this.WriteMappingSectionSummary(document, activitySummaryForThisSection);
                    }

                    // Grouped by NameDefinition.CostObjectName rather than the configuration's
                    // cost-object column used in WriteReportSection.
                    DataTable costObjectSummaryForThisSection = GetSummaryTable(sectionDataTable, NameDefinition.CostObjectName);
                    this.WriteCostObjectSectionSummary(document, costObjectSummaryForThisSection);
                }
            }


            // Heading sections pass a null coIdList and so skip the item details.
            if (writeItems && coIdList != null)
            {
                // Write the section activities, resources, and CERs
                // Note: merge uses unique Cost Object id and this allows for duplicate Cost Object names
                this.WriteNewSectionItems(document, sectionDataTable, coIdList, curStep, totalSteps);
            }
        }

        /// <summary>
        /// Writes a line of the form attribute name, colon, value for the section, taken from the
        /// WBS attributes of the mapping item found through the attribute table. It writes nothing
        /// when the attribute table is missing, lacks the searched column, has no row for the
        /// section id, or the item has no such attribute.
        /// </summary>
        private void WriteAttribute(Word.Document document, string attribute, string reportSectionId)
        {
            if (_reportDataSource.MappingStructureAttributesDataTable != null)
            {
                // The report type doubles as the column to search, except MappingId reports, which
                // search the mapping-item id column.
                string columnName = _reportConfiguration.UserConfiguration.Options.ReportType;
                if (columnName == Global.ReportType.MappingId)
                {
                    columnName = NameDefinition.MappingItemID;
                }
                if (!_reportDataSource.MappingStructureAttributesDataTable.Columns.Contains(columnName))
                {
                    return;
                }
                // The first row whose column value equals the section id is used.
                DataRow rowWResourceAsTaskRow = _reportDataSource.MappingStructureAttributesDataTable.AsEnumerable().FirstOrDefault(x => x.Field<string>(columnName) == reportSectionId);
                if (rowWResourceAsTaskRow == null)
                {
                    return;
                }
                string mappingUniqueId = rowWResourceAsTaskRow[NameDefinition.MappingItemID].ToString();
                WbsAttribute descriptionAttribute = _reportDataSource.WbsAttributes.GetAttribute(mappingUniqueId, attribute);
                if (descriptionAttribute != null)
                {
                    // Surrounded by newlines so the description sits in its own paragraph between
                    // the title and the tables.
                    this.InsertLine(document, "\n" + attribute + ": " + descriptionAttribute.Value + "\n", Global.NormalStyle);
                }
            }
        }

        /// <summary>
        /// Picks the column summaries group on: for activities the task-id attribute when the WBS
        /// attributes define it, else the activity-name column under a mapping and the activity
        /// column without one; for resources the mapping-item name under a mapping and the resource
        /// column without.
        /// </summary>
        private string GetGroupByColName(bool isActivity)
        {
            string groupByColName = string.Empty;
            if (isActivity)
            {
                if (_reportConfiguration.UserConfiguration.HasMapping())
                {
                    if (_reportDataSource.WbsAttributes.HasAttribute(NameDefinition.ATTRIBUTE_TASKID))
                    {
                        groupByColName = NameDefinition.ATTRIBUTE_TASKID;
                    }
                    else
                    {
                        groupByColName = NameDefinition.ActivityName;
                    }

                }
                else
                {
                    groupByColName = NameDefinition.Activity;
                }
            }
            else
            {
                groupByColName = _reportConfiguration.UserConfiguration.HasMapping() ? NameDefinition.MappingItemName : NameDefinition.Resource;
            }
            return groupByColName;
        }

        /// <summary>
        /// Groups the section rows by groupByColName, sums labor and cost per group, drops groups
        /// where both sums are zero, and returns null when none remain. Labor and cost column names
        /// depend on the mapping choice. Example: rows (A, 2, 100), (A, 3, 50), (B, 0, 0) give one
        /// row A with 5 and 150; B is dropped.
        /// </summary>
        private DataTable GetSummaryTable(DataTable sectionDataTable, string groupByColName)
        {
            string laborColName = _reportConfiguration.UserConfiguration.HasMapping() ? NameDefinition.Labor : _reportConfiguration.GetLaborColName();
            string costColName = _reportConfiguration.UserConfiguration.HasMapping() ? NameDefinition.Cost : NameDefinition.TotalCost;

            // Group rows by the group-by column and sum the labor and cost columns
            IEnumerable<DataRow> sectionSummaryDataTable =
                from row in sectionDataTable.AsEnumerable()
                group row by row.Field<string>(groupByColName) into g
                select g.Aggregate(
                        sectionDataTable.NewRow(),
                        (r, x) =>
                        {
                            // The aggregate seed is one new row of the section table's schema per
                            // group; each step rewrites the same three cells from the whole group,
                            // so the result is final after the first element. Other columns keep
                            // their defaults, and the row is not added to sectionDataTable.
                            r[groupByColName] = g.Select(row => row.Field<string>(groupByColName)).First();
                            // Sum over double? skips null values, so a group whose values are all
                            // null sums to 0.
                            r[laborColName] = g.Sum(row => row.Field<double?>(laborColName));
                            r[costColName] = g.Sum(row => row.Field<double?>(costColName));
                            return r;
                        });

            // Copy the DataTable
            DataTable temp = sectionSummaryDataTable.CopyToDataTable<DataRow>();
            // For task-id grouping the activity-name column is filled from the task list; tasks
            // not found leave it unset.
            if (groupByColName == NameDefinition.ATTRIBUTE_TASKID)
            {
                foreach (DataRow row in temp.Rows)
                {
                    string taskId = row[NameDefinition.ATTRIBUTE_TASKID].ToString();
                    Task taskRow = this._reportDataSource.Tasks.GetTask(taskId);
                    if (taskRow != null)
                    {
                        row[NameDefinition.ActivityName] = taskRow.Name;
                    }
                }
            }
            // A row survives when labor or cost is non-zero, e.g. 0 hours with a cost of 40 stays.
            EnumerableRowCollection<DataRow> filteredSummaryDataTable = temp.AsEnumerable()
                .Where(r => r.Field<double>(laborColName) != 0 || !(r.Field<double>(costColName) == 0));
            if (filteredSummaryDataTable.Any())
            {
                DataTable activitySummaryForThisSection = filteredSummaryDataTable.CopyToDataTable<DataRow>();
                // When cost is hidden in summaries the cost column is removed from the returned
                // table.
                if (!_reportConfiguration.UserConfiguration.Options.ShowCostInSummary)
                {
                    activitySummaryForThisSection.Columns.Remove(costColName);
                }
                return activitySummaryForThisSection;
            }
            return null;
        }

        /// <summary>
        /// Writes the mapping-item summary: columns adjusted with GetMappingItemColumnDict, a
        /// bottom total row labelled by the mapping-item name, then a blank line, a header and the
        /// table. A null table writes nothing.
        /// </summary>
        private void WriteMappingSectionSummary(Word.Document document, DataTable summaryTable)
        {
            if (summaryTable == null)
            {
                return;
            }
            string headingName = string.Empty;
            string summaryName = string.Empty;
            Dictionary<string, string> columnDict = null;

            // Note: Mapping not used not applicable here so assume Mapping is used always
            headingName = NameDefinition.MappingItemName;
            // The labels are fixed to the mapping forms, as this summary is written only when a
            // mapping is in use.
            summaryName = NameDefinition.MappingSummary;
            columnDict = GetMappingItemColumnDict();

            CommonUtilities.AdjustColumns(summaryTable, columnDict);
            CommonUtilities.AddBottomTotalRow(summaryTable, headingName);

            // Note: Sensitivity value should not be formatted
            TableConfiguration tableConfiguration = new TableConfiguration();

            this.InsertLine(document, "\n", Global.NormalStyle);
            this.InsertLine(document, summaryName + "\n", Global.ParagraphHeaderStyle);
            this.WriteTable(document, summaryTable, tableConfiguration);
        }

        /// <summary>
        /// Cost-object counterpart of WriteMappingSectionSummary, using
        /// GetCostObjectSummaryColumnDict and a total row labelled by the cost-object name; a null
        /// table writes nothing.
        /// </summary>
        private void WriteCostObjectSectionSummary(Word.Document document, DataTable summaryTable)
        {
            if (summaryTable == null)
            {
                return;
            }
            string headingName = string.Empty;
            string summaryName = string.Empty;
            Dictionary<string, string> columnDict = null;


            headingName = NameDefinition.CostObjectName;
            summaryName = NameDefinition.CostObjectSummary;
            columnDict = GetCostObjectSummaryColumnDict();


            CommonUtilities.AdjustColumns(summaryTable, columnDict);
            CommonUtilities.AddBottomTotalRow(summaryTable, headingName);

            // Note: Sensitivity value should not be formatted
            TableConfiguration tableConfiguration = new TableConfiguration();

            this.InsertLine(document, "\n", Global.NormalStyle);
            this.InsertLine(document, summaryName + "\n", Global.ParagraphHeaderStyle);
            this.WriteTable(document, summaryTable, tableConfiguration);
        }
        /// <summary>
        /// Activity or resource summary for single-driver reports; isActivity chooses the total-row
        /// label, header text and column map, with labels following the mapping choice.
        /// </summary>
        private void WriteSectionSummary(Word.Document document, DataTable summaryTable, bool isActivity)
        {
            if (summaryTable == null)
            {
                return;
            }
            string headingName = string.Empty;
            string summaryName = string.Empty;
            Dictionary<string, string> columnDict = null;

            if (isActivity)
            {
                headingName = _reportConfiguration.UserConfiguration.HasMapping() ? NameDefinition.ActivityName : NameDefinition.Activity;
                summaryName = NameDefinition.ActivitySummary;
                columnDict = GetItemActColumnDict();
            }
            else
            {
                headingName = _reportConfiguration.UserConfiguration.HasMapping() ? NameDefinition.ResourceName : NameDefinition.Resource;
                summaryName = NameDefinition.ResourceSummary;
                columnDict = GetItemResColumnDict();
            }

            // Columns are adjusted before the total row is added, so the total row uses the
            // adjusted table.
            CommonUtilities.AdjustColumns(summaryTable, columnDict);
            CommonUtilities.AddBottomTotalRow(summaryTable, headingName);

            // Note: Sensitivity value should not be formatted
            TableConfiguration tableConfiguration = new TableConfiguration();

            this.InsertLine(document, "\n", Global.NormalStyle);
            this.InsertLine(document, summaryName + "\n", Global.ParagraphHeaderStyle);
            this.WriteTable(document, summaryTable, tableConfiguration);
        }

        /// <summary>
        /// Writes the details for each distinct (mapping id, cost object id, activity id)
        /// combination of a section, or (cost object id, activity id) without a mapping: the
        /// activity table, its resources table and the CER data matching the selected CER for that
        /// cost object. Rate CERs, whose y-axis group is neither activities nor resources, are
        /// written once per cost object before its first activity; activity and resource CERs
        /// follow each activity's tables. coIdList is shared with the caller and records the cost
        /// objects already started.
        /// </summary>
        private void WriteSectionItems(Word.Document document, DataTable sectionDataTable, List<string> coIdList, int curStep, int totalSteps)
        {
            // Note: Sensitivity value should not be formatted
            bool writeSummaryAfterSensitivity = false;
            List<string> processedActIdList = new List<string>();
            DataTable coIdNameIdPermuationTable = null;
            // ToTable with distinct true keeps one row per combination, so the resource rows of an
            // activity collapse into one.
            if (_reportConfiguration.UserConfiguration.HasMapping())
            {
                // Note: Need mapping item id to correctly map from section table to Cost Element Relationship Grid
                coIdNameIdPermuationTable = sectionDataTable.DefaultView.ToTable(true, NameDefinition.MappingItemID, NameDefinition.CostObjectID, NameDefinition.ActivityID);
            }
            else
            {
                coIdNameIdPermuationTable = sectionDataTable.DefaultView.ToTable(true, NameDefinition.CostObjectID, NameDefinition.ActivityID);
            }
            List<CERSelectionForCostObject> cerSelectionForCoList = null;
            // Without CER selections for the selected mapping no item is written; SingleOrDefault
            // throws if more than one set exists.
            WbsCERSelectionForCostObject wbsCERSelectionForCostObject = _reportConfiguration.UserConfiguration.WBSCERSelectionForCostObjects.SingleOrDefault(
                                                                    x => x.MappingName == _reportConfiguration.UserConfiguration.SelectMappingName);
            if (wbsCERSelectionForCostObject == null)
            {
                return;
            }
            else
            {
                cerSelectionForCoList = wbsCERSelectionForCostObject.CERSelectionForCostObjects;
            }
            int progressValue = CommonUtilities.GetProgressBarValue(curStep, totalSteps);
            string progressString = CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file report section for ";
            // actionPerformed marks a cost object met for the first time whose rate CER has not
            // been written yet; it is set again when the next new cost object appears.
            bool actionPerformed = false;
            foreach (DataRow row in coIdNameIdPermuationTable.Rows)
            {
                // Check if the Cost Object should be reported on. Report only on the first activity in this Cost Object
                string coId = row[NameDefinition.CostObjectID].ToString();
                // A cost object id not yet in coIdList is recorded, which starts its
                // first-activity handling below.
                if (!coIdList.Contains(coId))
                {
                    // Cost Object not reported yet
                    coIdList.Add(coId);
                    actionPerformed = true;
                    // Note: if non-default inputs exist on this CO that have hints, then we should write the summary after CERs are written
                    writeSummaryAfterSensitivity = true;
                }

                // Update progress bar
                string mappingId = string.Empty;
                string itemName = string.Empty;
                // The progress label names the mapping item under a mapping and the cost object
                // without one.
                if (_reportConfiguration.UserConfiguration.HasMapping())
                {
                    mappingId = row[NameDefinition.MappingItemID].ToString();
                    itemName = NameDefinition.MappingItemLowercase + " " + mappingId;
                }
                else
                {
                    mappingId = row[NameDefinition.CostObjectID].ToString();
                    itemName = NameDefinition.CostObject + " " + mappingId;
                }
                string progressString1 = progressString + itemName;
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, progressString1 ?? "");

                string activityId = row[NameDefinition.ActivityID].ToString();
                // In attribute-level reports the same activity can appear under several
                // combinations, so only its first occurrence is written; cost-object and
                // mapping-id reports write every combination.
                if (_reportConfiguration.UserConfiguration.Options.ReportType != Global.ReportType.CostObject && _reportConfiguration.UserConfiguration.Options.ReportType != Global.ReportType.MappingId)
                {
                    if (processedActIdList.Contains(activityId))
                    {
                        // Already processed Activity CERs
                        continue;
                    }
                    else
                    {
                        processedActIdList.Add(activityId);
                    }
                }

                // Without a mapping the selection is matched on an empty mapping item id, so CER
                // selections for unmapped data need an empty MappingItemId.
                string mappingId1 = "";
                if (_reportConfiguration.UserConfiguration.HasMapping())
                {
                    mappingId1 = mappingId;
                }
                // Same the YAxisItemGroupName determines its an activity or resource CER selection
                CERSelectionForCostObject cerSelectionForCo = cerSelectionForCoList.SingleOrDefault(x => x.MappingItemId == mappingId1 && x.CostObjectId == coId);
                // A missing selection stops the whole report with an exception, and
                // SingleOrDefault also throws when two selections match.
                if (cerSelectionForCo == null)
                {
                    throw new Exception(NameDefinition.ErrorCantFindCERSelection);
                }
                // isRate is true when the y-axis group is anything but activities or resources,
                // e.g. a metrics or cost-object group.
                bool isRate = (cerSelectionForCo.YAxisItemGroupShortName != NameDefinition.ShortGroupNameActivities && cerSelectionForCo.YAxisItemGroupShortName != NameDefinition.ShortGroupNameResources);
                // Activity and resource CERs always go after the activity's tables, so the flag is
                // forced on for them.
                if (!isRate)
                {
                    writeSummaryAfterSensitivity = true;
                }
                Sensitivity sensitivity = null;
                // Sensitivities are looked up by cost object id and matched on input, x-axis and
                // y-axis short names; the first match is used.
                if (_reportDataSource.CostObjectToSensitivitiesDict.ContainsKey(coId))
                {
                    // Order of YAxix items is not important because we will take matching CER selection YAxisItem to XAxis Item within CER selection set
                    sensitivity = _reportDataSource.CostObjectToSensitivitiesDict[coId].FirstOrDefault(s => s.InputName == cerSelectionForCo.InputName &&
                                    s.XAxisItemShortName == cerSelectionForCo.XAxisItemShortName && s.YAxisItemShortName == cerSelectionForCo.YAxisItemShortName);
                    if (sensitivity != null)
                    {
                        // The rate CER is written once: both flags are cleared after writing, so
                        // later activities of the same cost object skip this block and the CER
                        // call after their tables.
                        if (actionPerformed && isRate)
                        {
                            // Update progress bar
                            Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, progressString1 + " CER Data");
                            // An empty activity name and a null resource list are passed;
                            // WriteCERDataForThisCO filters on them only for activity and resource
                            // groups, so rate CERs are unaffected.
                            this.WriteCERDataForThisCO(document, sensitivity, cerSelectionForCo, "", null);
                            writeSummaryAfterSensitivity = false;
                            actionPerformed = false;
                        }
                    }
                }

                // Activities with no non-zero cost row come back null and get no tables or CER
                // data.
                DataTable activitiesForThisSection = this.GetActivitiesSectionTable(sectionDataTable, activityId);
                if (activitiesForThisSection != null)
                {
                    Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, progressString1 + " Activity " + activityId);
                    // Write activities table
                    WriteActivity(document, sectionDataTable, activitiesForThisSection);

                    Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, progressString1 + " Activity " + activityId + " Resources");
                    // Write resources table
                    WriteResources(document, activitiesForThisSection);

                    if (writeSummaryAfterSensitivity && sensitivity != null)
                    {
                        string costObjectName = _reportConfiguration.GetActivityColName();
                        string resColName = _reportConfiguration.GetResourceColName();
                        // The activity name comes from the first row of the activity's table and
                        // the distinct resource names from the configuration's resource column;
                        // WriteCERDataForThisCO uses both to pick matching CERs.
                        string activityName = activitiesForThisSection.Rows[0][costObjectName].ToString();
                        List<string> distinctResourceNames = activitiesForThisSection.DefaultView.ToTable(true, resColName).AsEnumerable().Select(r => r.Field<string>(resColName ?? "")).ToList();
                        Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, progressString1 + " CER Data");
                        this.WriteCERDataForThisCO(document, sensitivity, cerSelectionForCo, activityName, distinctResourceNames);
                    }
                }
            }
        }

        /// <summary>
        /// Multiple-driver details: for each cost object in the section with numeric non-default
        /// inputs, writes its name, mapping resource summary, optional finding data, a non-default
        /// input summary table and, per input, its value, units, notes, optional finding data and
        /// sensitivity analysis. Cost objects without such inputs write nothing here.
        /// </summary>
        private void WriteNewSectionItems(Word.Document document, DataTable sectionDataTable, List<string> coIdList,
                                                                        int curStep, int totalSteps)
        {

            // One configuration with last-row styling off serves every summary table written in
            // the loop.
            TableConfiguration tableConfiguration = new TableConfiguration();
            tableConfiguration.FormatAndStyle.ApplyStyleLastRow = false;

            foreach (string coUniqueId in DataEngine.GetDistinctColumnValues<string>(sectionDataTable, NameDefinition.CostObjectID))
            {
                string coName = "";
                bool createDetailedTOC = _reportConfiguration.UserConfiguration.Options.ActivityTOC;

                // Filters the input-difference table on this cost object id with Numeric equal to
                // true, so only numeric differing inputs are reported.
                Dictionary<string, object> identifierDict = new Dictionary<string, object>();
                identifierDict.Add(NameDefinition.CostObjectID, coUniqueId);
                identifierDict.Add(NameDefinition.Numeric, true);
                IEnumerable<DataRow> nonDefaultInputsForThisCOTempTable = DataEngine.GetRows(_reportDataSource.InputDiffDataTable, identifierDict);


                if (nonDefaultInputsForThisCOTempTable.Any())
                {
                    DataTable nonDefaultInputsForThisCOTable = nonDefaultInputsForThisCOTempTable.CopyToDataTable<DataRow>();

                    // The finding flag is read from the first row only and compared to true
                    // ignoring case, e.g. True and TRUE both count.
                    string hasCostObjectFinding = nonDefaultInputsForThisCOTable.Rows[0][NameDefinition.HasCostObjectFinding].ToString();
                    bool showCostObjectFindingData = false;
                    if (string.Compare(hasCostObjectFinding, "true", true) == 0)
                    {
                        showCostObjectFindingData = true;
                    }

                    List<string> nonDefaultInputNames = DataEngine.GetDistinctColumnValues<string>(nonDefaultInputsForThisCOTable, NameDefinition.InputName);


                    // The cost object name also comes from the first input row.
                    coName = nonDefaultInputsForThisCOTable.Rows[0][NameDefinition.CostObjectName].ToString();

                    DataTable nonDefaultInputsFindingsData = null;

                    this.WriteCostObjectName(document, coName, createDetailedTOC);
                    if (this._reportConfiguration.UserConfiguration.HasMapping())
                    {
                        // Mapping resource summaries are written only under a mapping; the method
                        // itself writes nothing when the cost object has none.
                        this.WriteMappingResourceSummaryTable(document, coUniqueId, coName);
                    }
                    // Cost-object finding data needs the row's flag, the option and
                    // multiple-driver mode together; the table built here is reused per input
                    // below.
                    if (showCostObjectFindingData &&
                       _reportConfiguration.UserConfiguration.Options.ShowCostObjectFindingData &&
                       _reportConfiguration.UserConfiguration.Options.CostDrivers == NameDefinition.MultipleCostDriver)
                    {
                        nonDefaultInputsFindingsData = GetNonDefaultInputsFindingsData(nonDefaultInputsForThisCOTable, nonDefaultInputNames, coUniqueId);

                        this.WriteNonDefaultInputsFindingData(document, coName, nonDefaultInputsFindingsData);
                    }

                    this.InsertLine(document, "\n", Global.NormalStyle);
                    this.InsertLine(document, coName + ": " + NameDefinition.NonDefaultInputSummary + "\n", Global.ParagraphHeaderStyle);

                    // Copied before the columns are adjusted, so nonDefaultInputsForThisCOTable
                    // keeps the column names the per-input lookups below use.
                    DataTable nonDefaultInputSummaryTable = nonDefaultInputsForThisCOTable.Copy();
                    CommonUtilities.AdjustColumns(nonDefaultInputSummaryTable, this._reportConfiguration.ReportTableNonDefaultInputSummaryColumnDict);
                    this.WriteTable(document, nonDefaultInputSummaryTable, tableConfiguration);

                    foreach (string nonDefaultInputName in nonDefaultInputNames)
                    {
                        // Each input's value, units and notes come from the first matching row of
                        // the cost object's non-default inputs.
                        DataRow nonDefaultInputRow = DataEngine.GetFirstRow(nonDefaultInputsForThisCOTable, NameDefinition.InputName, nonDefaultInputName);
                        if (nonDefaultInputRow != null)
                        {
                            this.InsertLine(document, "\n", Global.NormalStyle);
                            this.InsertLine(document, NameDefinition.InputName + ": " + nonDefaultInputName + "\n", Global.NormalStyle);
                            this.InsertLine(document, NameDefinition.InputValue + ": " + nonDefaultInputRow[NameDefinition.Value].ToString() + "\n", Global.NormalStyle);
                            this.InsertLine(document, NameDefinition.InputUnits + ": " + nonDefaultInputRow[NameDefinition.Units].ToString() + "\n", Global.NormalStyle);
                            this.InsertLine(document, NameDefinition.InputNotes + ": " + nonDefaultInputRow[NameDefinition.Notes].ToString() + "\n", Global.NormalStyle);

                            if (_reportConfiguration.UserConfiguration.Options.ShowInputFindingData)
                            {
                                DataTable nonDefaultInputFindingsData = null;
                                // With cost-object finding data present the input's columns are
                                // cut from it; otherwise finding data is built for this single
                                // input.
                                if (showCostObjectFindingData)
                                {
                                    // Note: since we only collected finding data for the nonDefaultInputsForThisCOTable we must filter out only what we need for this nonDefaultInputName
                                    nonDefaultInputFindingsData = GetFindingDataForThisNonDefaultInput(nonDefaultInputsFindingsData, nonDefaultInputName);
                                }
                                else
                                {
                                    // A one-element list limits the finding table to this input's
                                    // column plus Row and LaborRequirement.
                                    List<string> uniqueInputName = new List<string>();
                                    uniqueInputName.Add(nonDefaultInputName);
                                    // Note: there is no CO finding data so then we need to collect finding data (only relevant sensitivities are collected)
                                    nonDefaultInputFindingsData = GetNonDefaultInputsFindingsData(nonDefaultInputsForThisCOTable, uniqueInputName, coUniqueId);
                                }

                                // Writes a None line when no usable finding data was produced.
                                this.WriteNonDefaultInputsFindingData(document, nonDefaultInputName, nonDefaultInputFindingsData);
                            }
                            // Sensitivity analysis is keyed by (cost object id, input name);
                            // inputs without a registered sensitivity get none.
                            Tuple<string, string> coUniqueIdInputNameKey = new Tuple<string, string>(coUniqueId, nonDefaultInputName);
                            if (_reportDataSource.NonDefaultCostObjectInputToSensitivityDict.ContainsKey(coUniqueIdInputNameKey))
                            {
                                this.WriteSensitivityAnalysis(document, _reportDataSource.NonDefaultCostObjectInputToSensitivityDict[coUniqueIdInputNameKey]);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Writes the cost object's title after a blank line: a Heading2 line without trailing
        /// newline when createDetailedTOC is set, otherwise a paragraph header followed by a
        /// newline.
        /// </summary>
        private void WriteCostObjectName(Word.Document document, string coName, bool createDetailedTOC)
        {
            // Note: CO findings are not written if complicated mapping structure
            this.InsertLine(document, "\n", Global.NormalStyle);
            TextConfiguration coTitleTextConfiguration = Global.ParagraphHeaderStyle;
            if (createDetailedTOC)
            {

                coTitleTextConfiguration = Global.Heading2Style;
                this.InsertLine(document, coName ?? "", coTitleTextConfiguration);
            }
            else
            {
                this.InsertLine(document, coName + "\n", coTitleTextConfiguration);
            }
        }

        /// <summary>
        /// Cuts the Row, input and LaborRequirement columns for one input out of the combined
        /// finding table. Returns null when any of the three is missing, e.g. when the input had no
        /// sensitivity data and its column was removed for being empty;
        /// WriteNonDefaultInputsFindingData then writes None.
        /// </summary>
        private DataTable GetFindingDataForThisNonDefaultInput(DataTable nonDefaultInputsHistoricalDataTable, string nonDefaultInputName)
        {
            List<string> colNames = new List<string>();
            colNames.Add(NameDefinition.Row);
            colNames.Add(nonDefaultInputName);
            colNames.Add(NameDefinition.LaborRequirement);

            foreach (string colName in colNames)
            {
                if (!nonDefaultInputsHistoricalDataTable.Columns.Contains(colName))
                {
                    return null;
                }
            }
            // The three columns are checked before the sub-table is built, so a missing one yields
            // null instead of an exception here.
            return DataEngine.CreateSubTable(nonDefaultInputsHistoricalDataTable, colNames);
        }

        /// <summary>
        /// Writes the mapping resource summary grid stored as JSON for a cost object. It reads the
        /// first data grid from the JSON, renames its last column to a readable mapping-item name
        /// when the task id in that header resolves to exactly one task row, flattens newlines in
        /// the first header, and writes it with last-row styling on. Missing rows, empty JSON or an
        /// empty grid end the method without output.
        /// </summary>
        private void WriteMappingResourceSummaryTable(Word.Document document, string uniqueCostObjectId, string costObjectName)
        {
            // Only the first row for the cost object id is read.
            DataRow row = DataEngine.GetFirstRow(this._reportDataSource.MappingResourceSummaryDataTable, NameDefinition.CostObjectID, uniqueCostObjectId);
            if (row == null)
            {
                return;
            }
            // Note: not all cost objects have mapping resource summary data
            string jsonDataGridString = row[NameDefinition.MappingResourceSummary].ToString();
            // A DBNull cell also ends up empty here, since DBNull.ToString returns an empty
            // string.
            if (jsonDataGridString == string.Empty)
            {
                return;
            }

            // Note: see WBSCostDataGridJSON to get the format
            JObject jsonObject = JObject.Parse(@jsonDataGridString);
            // JObject.Parse throws on malformed JSON; the @ before the variable name is only an
            // identifier prefix and leaves the string unchanged.
            JToken dataGrids = jsonObject[NameDefinition.JsonDataGrids];
            if (dataGrids == null)
            {
                return;
            }
            // An empty data-grid array writes nothing, and only index 0 is used below.
            if (!dataGrids.HasValues)
            {
                return;
            }
            // Note: Index 0 is the CostObject dictated by the min distance
            JToken dataGridToken = dataGrids[0][NameDefinition.JsonDataGrid];
            if (dataGridToken == null)
            {
                return;
            }

            // Json.NET's DataTable converter turns the grid array into a DataTable, taking column
            // names from the objects' property names.
            DataTable dataGrid00 = JsonConvert.DeserializeObject<DataTable>(dataGridToken.ToString());
            // A grid with no rows or no columns writes nothing.
            if (dataGrid00 == null || dataGrid00.Rows.Count == 0 || dataGrid00.Columns.Count == 0)
            {
                return;
            }
            // Note: this column header is not present in the coresponding table within the worksheet
            string columnHeader1 = dataGrid00.Columns[dataGrid00.Columns.Count - 1].ColumnName;
            // The last header is treated as a task id and looked up among attribute rows marked
            // Task.
            Dictionary<string, object> identifierDict = new Dictionary<string, object>();
            identifierDict.Add(NameDefinition.ATTRIBUTE_TASKID, columnHeader1);
            identifierDict.Add(NameDefinition.ATTRIBUTE_TASKORRESOURCE, "Task");
            IEnumerable<DataRow> attributeRows = DataEngine.GetRows(this._reportDataSource.MappingStructureAttributesDataTable, identifierDict);
            // Renamed only when exactly one task row matches and the attribute table has the
            // mapping-item name column; otherwise the raw id stays as the header.
            if (attributeRows.Any() && attributeRows.Count() == 1 && this._reportDataSource.MappingStructureAttributesDataTable.Columns.Contains(NameDefinition.MappingItemName))
            {
                // Note: There may not be a MappingItemName column if the MAT file was precompared with pre-6.6 tool that didn't have this column
                string mappingItemName = attributeRows.First()[NameDefinition.MappingItemName].ToString();
                // Note: show the readable mapping id in column header
                dataGrid00.Columns[dataGrid00.Columns.Count - 1].ColumnName = mappingItemName;
            }

            // Note: replace the newlines with a space
            string columnHeader = dataGrid00.Columns[0].ColumnName.Replace("\n", " ");
            // Newlines in the first header become spaces, so a two-line header prints on one line.
            dataGrid00.Columns[0].ColumnName = columnHeader;

            this.InsertLine(document, "\n", Global.NormalStyle);
            this.InsertLine(document, costObjectName + ": " + NameDefinition.MappingResourceSummary + "\n", Global.ParagraphHeaderStyle);

            TableConfiguration tableConfiguration = new TableConfiguration();
            // Last-row styling is switched on for this table.
            tableConfiguration.FormatAndStyle.ApplyStyleLastRow = true;
            this.WriteTable(document, dataGrid00, tableConfiguration);
        }


        

        
        /// <summary>
        /// Writes a header of the form name, colon, finding data, then either the findings table or
        /// a None line when the table is null or has no rows.
        /// </summary>
        private void WriteNonDefaultInputsFindingData(Word.Document document, string name, DataTable nonDefaultInputsFindingsData)
        {
            this.InsertLine(document, "\n", Global.NormalStyle);
            this.InsertLine(document, name + ": " + NameDefinition.FindingData + "\n", Global.ParagraphHeaderStyle);
            // Note: Sensitivity value should not be formatted
            if (nonDefaultInputsFindingsData != null && nonDefaultInputsFindingsData.Rows.Count > 0)
            {
                // Findings get no last-row styling but first-column styling, which sets the Row
                // numbers apart.
                TableConfiguration nonDefaultInputsFindingsDataTableConfiguration = new TableConfiguration();
                nonDefaultInputsFindingsDataTableConfiguration.FormatAndStyle.ApplyStyleLastRow = false;
                nonDefaultInputsFindingsDataTableConfiguration.FormatAndStyle.ApplyStyleFirstColumn = true;
                // Tables with more than three columns are fitted to the window, e.g. Row, two
                // inputs and LaborRequirement make four; one input with Row and LaborRequirement
                // keeps the default.
                if (nonDefaultInputsFindingsData.Columns.Count > 3)
                {
                    nonDefaultInputsFindingsDataTableConfiguration.FormatAndStyle.AutoFitBehavior = Word.WdAutoFitBehavior.wdAutoFitWindow;
                }
                // Marks the table as sensitivity data, which GetValueWithFormat formats with the
                // round-trip R format instead of rounding.
                nonDefaultInputsFindingsDataTableConfiguration.IsSensitivityData = true;
                this.WriteTable(document, nonDefaultInputsFindingsData, nonDefaultInputsFindingsDataTableConfiguration);
            }
            else
            {
                this.InsertLine(document, NameDefinition.None + "\n", Global.NormalStyle);
            }
        }

        /// <summary>
        /// Note: nonDefaultInputsForThisCOTable contains two rows for each non-Default input for this CO containing the historical data of the dimension inputs as well as the historical data from a dedicated labor input
        ///       the TX (Tranche X) and TY (Tranche Y) use the historical data of the dimension inputs while the TL (Tranche L) uses the historical data from a dedicated labor input 
        /// Note: The reason why we need to create this setup rather than utilizing the sensitvity data is a non-default input may not be apart of the sensitivity as it's own input nor
        ///       as apart of a cost driver. The finding data is not tied to the Cost Driver Sensitivity analysis but the true non-default data points themselves. 
        /// Note: we are making dictionaries of "temporary" sensitivities where we know nonDefaultInputName is apart of but we don't know the other input names as they are inputName and we don't know the non-default input is X-axis or Y-axis
        /// Note: table rows for historical data command line tool does not contain the size of the data        
        /// </summary>        
        private DataTable GetNonDefaultInputsFindingsData(DataTable nonDefaultInputsForThisCOTable, List<string> nonDefaultInputNames, string uniqueCostObjectId)
        {
            // Builds one table of historical points for the given non-default inputs: a Row
            // number, one double column per input and a LaborRequirement column, filled from each
            // input's own sensitivity result. Rows are created by the first input that yields data
            // and later inputs fill their column by position; columns left entirely null are
            // removed at the end.
            string costObjectName = nonDefaultInputsForThisCOTable.Rows[0][NameDefinition.CostObjectName].ToString();

            DataTable nonDefaultInputsCostDriverFindingsData = new DataTable();
            // Row is added without a type and so holds strings; the one-based numbers written
            // below are stored as text.
            nonDefaultInputsCostDriverFindingsData.Columns.Add(NameDefinition.Row);

            foreach (string inputName in nonDefaultInputNames)
            {
                // Note: Name of column does not use UnitNameDefinition to construct string
                nonDefaultInputsCostDriverFindingsData.Columns.Add(inputName, typeof(double));
            }

            // Ensures the LaborRequirement column and the rows are created only once, by the first
            // input whose historical data is found.
            bool neededLaborColumnAdd = true;
            foreach (string inputName in nonDefaultInputNames)
            {
                DataRow nonDefaultInputRow = DataEngine.GetFirstRow(nonDefaultInputsForThisCOTable, NameDefinition.InputName, inputName);
                if (nonDefaultInputRow != null)
                {
                    Tuple<string, string> costObjectUniqueIdAndInputNameTuple = new Tuple<string, string>(uniqueCostObjectId, inputName);
                    // Inputs without a sensitivity for (cost object id, input name), or whose
                    // sensitivity has no result for its own (x, y) pair, add nothing and their
                    // column stays null.
                    if (_reportDataSource.NonDefaultCostObjectInputToSensitivityDict.ContainsKey(costObjectUniqueIdAndInputNameTuple))
                    {
                        Sensitivity sensitivity = _reportDataSource.NonDefaultCostObjectInputToSensitivityDict[costObjectUniqueIdAndInputNameTuple];

                        Tuple<string, string> xAxisYAxisItemTuple = new Tuple<string, string>(sensitivity.XAxisItemName, sensitivity.YAxisItemName);
                        if (sensitivity.XItemYItemToBytesDict.ContainsKey(xAxisYAxisItemTuple))
                        {
                            List<string> nonDefaultInput = new List<string>();
                            nonDefaultInput.Add(inputName);
                            DataTable dataTable = sensitivity.XItemYItemToBytesDict[xAxisYAxisItemTuple].HistoricalData;
                            // LaborRequirement is asked for only when the historical data has that
                            // column.
                            bool hasLaborRequirementHistoricalData = dataTable != null && dataTable.Columns.Contains(NameDefinition.LaborRequirement);
                            if (hasLaborRequirementHistoricalData)
                            {
                                nonDefaultInput.Add(NameDefinition.LaborRequirement);
                            }
                            DataTable nonDefaultHistoricalDataTable = DataEngine.CreateSubTable(dataTable, nonDefaultInput);
                            if (nonDefaultHistoricalDataTable != null)
                            {
                                // The first successful input decides the row count, e.g. 12
                                // historical points create rows numbered 1 to 12.
                                if (neededLaborColumnAdd)
                                {
                                    nonDefaultInputsCostDriverFindingsData.Columns.Add(NameDefinition.LaborRequirement);
                                    for (int i = 0; i < nonDefaultHistoricalDataTable.Rows.Count; i++)
                                    {
                                        DataRow newRow = nonDefaultInputsCostDriverFindingsData.NewRow();
                                        newRow[NameDefinition.Row] = i + 1; // Note: make row Row start count with 1 not 0
                                        if (hasLaborRequirementHistoricalData)
                                        {
                                            newRow[NameDefinition.LaborRequirement] = nonDefaultHistoricalDataTable.Rows[i][NameDefinition.LaborRequirement];
                                        }
                                        nonDefaultInputsCostDriverFindingsData.Rows.Add(newRow);
                                    }
                                    neededLaborColumnAdd = false;
                                }

                                // Note: assume row order is the same from all dataTables
                                for (int i = 0; i < nonDefaultHistoricalDataTable.Rows.Count; i++)
                                {
                                    // Values are matched by row position, so each input's i-th
                                    // historical point lands in row i.
                                    nonDefaultInputsCostDriverFindingsData.Rows[i][inputName] = nonDefaultHistoricalDataTable.Rows[i][inputName];
                                }
                            }
                        }
                    }
                }
            }
            // Columns are copied to an array first, since removing from Columns while enumerating
            // it would throw.
            DataColumn[] arrColumns = nonDefaultInputsCostDriverFindingsData.Columns.Cast<DataColumn>().ToArray();
            for (int col = 0; col < arrColumns.Length; col++)
            {
                DataColumn column = arrColumns[col];
                // A column is dropped when every row is null there; with no rows at all All is
                // true for every column, so all columns go and an empty table is returned.
                if (nonDefaultInputsCostDriverFindingsData.AsEnumerable().All(dr => dr.IsNull(column)))
                {
                    nonDefaultInputsCostDriverFindingsData.Columns.Remove(column);
                }
            }

            return nonDefaultInputsCostDriverFindingsData;
        }


        /// <summary>
        /// Returns the section rows of one activity that have a non-null, non-zero value in the
        /// configuration's cost column, or null when there are none; WriteSectionItems then skips
        /// the activity's tables.
        /// </summary>
        private DataTable GetActivitiesSectionTable(DataTable sectionDataTable, string activityId)
        {
            string costColName = _reportConfiguration.GetCostColName();

            var activitiesRows = from r in sectionDataTable.AsEnumerable()
                                 where r[NameDefinition.ActivityID].ToString() == activityId && r.Field<double?>(costColName) != null && r.Field<double?>(costColName) != 0
                                 select r;
            if (!activitiesRows.Any())
            {
                return null;
            }
            DataTable activitiesForThisSection = activitiesRows.CopyToDataTable<DataRow>();
            return activitiesForThisSection;
        }

        /// <summary>
        /// Writes the input-difference table under a Heading1 title from a copy of the data
        /// source's table, so adjusting its columns leaves the original untouched.
        /// </summary>
        private void WriteInputDiff(Word.Document document)
        {
            // Note: Sensitivity value should not be formatted
            TableConfiguration tableConfiguration = new TableConfiguration();
            tableConfiguration.FormatAndStyle.ApplyStyleLastRow = false;
            tableConfiguration.FormatAndStyle.AllowAutoFit = false;

            DataTable inputDiffTable = this._reportDataSource.InputDiffDataTable.Copy();
            CommonUtilities.AdjustColumns(inputDiffTable, _reportConfiguration.ReportTableInputDiffColumnDict);
            this.InsertLine(document, NameDefinition.InputDiff ?? "", Global.Heading1Style);
            this.WriteTable(document, inputDiffTable, tableConfiguration);
        }

        // Note: this method writes CO, Activity and Resource narratives
        private void WriteNarrative(Word.Document document, string coDefName)
        {
            // Note: Default type faced used
            TextConfiguration titleTextConfiguration = new TextConfiguration(Global.NormalStyle);
            // Adds a bold Narrative label and a stock narrative for software component, software
            // COTS and hardware cost object definitions; any other definition name writes nothing.
            titleTextConfiguration.Bold = 1;

            if (coDefName == NameDefinition.CODefNameSoftwareComponent)
            {
                this.InsertLine(document, NameDefinition.Narrative + "\n", titleTextConfiguration);
                AppendNarrative(document, NameDefinition.SoftwareComponentNarrativeRTF);
            }
            else if (coDefName == NameDefinition.CODefNameSoftwareCOTS)
            {
                this.InsertLine(document, NameDefinition.Narrative + "\n", titleTextConfiguration);
                AppendNarrative(document, NameDefinition.SoftwareCOTSNarrativeRTF);
            }
            else if (coDefName == NameDefinition.CODefNameHardwareComponent || coDefName == NameDefinition.CODefNameHardwareCOTS)
            {
                // Both hardware definitions share one narrative.
                this.InsertLine(document, NameDefinition.Narrative + "\n", titleTextConfiguration);
                AppendNarrative(document, NameDefinition.HardwareNarrativeRTF);
            }
        }

        /// <summary>
        /// Writes the appendix on a new page: for each cost object definition in the report, its
        /// name, narrative, and the inputs, activities and resources with their descriptions. Every
        /// definition after the first starts on a fresh page.
        /// </summary>
        private void WriteAppendix(Word.Document document, int curStep, int totalSteps)
        {
            this.InsertPageBreak(document);

            this.InsertLine(document, NameDefinition.APPENDIX ?? "", Global.Heading1Style);
            this.InsertLine(document, "\n", Global.NormalStyle);

            Dictionary<string, AppendixItem> appendixItemsDict = CreatAppendixItemsDict();

            TextConfiguration titleTextConfiguration = new TextConfiguration(Global.NormalStyle);
            titleTextConfiguration.Bold = 1;

            // cnt only tells the first definition apart, so the appendix heading and the first
            // definition share a page.
            int cnt = 0;
            int progressValue = CommonUtilities.GetProgressBarValue(curStep, totalSteps);
            foreach (KeyValuePair<string, AppendixItem> item in appendixItemsDict)
            {
                string coDefName = item.Key;
                AppendixItem appendixItem = item.Value;
                if (cnt > 0)
                {
                    this.InsertPageBreak(document);
                }

                this.InsertLine(document, coDefName + "\n\n", Global.ParagraphHeaderStyle);
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file appendix for cost object \"" + coDefName + "\"");
                WriteNarrative(document, coDefName);
                
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file appendix for the cost object: \"" + coDefName + "\" Inputs");
                // Inputs are present only when the report has CER columns, since
                // CreatAppendixItemsDict collects them only then.
                foreach (InputItem inputItem in appendixItem.InputItems)
                {
                    InsertLine(document, NameDefinition.Input + ": " + inputItem.Name + "\n", titleTextConfiguration);
                    InsertLine(document, inputItem.Description + "\n\n", Global.NormalStyle);
                }

                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file appendix for cost object: \"" + coDefName + "\" Activities");
                foreach (ActItem actItem in appendixItem.ActItems)
                {
                    InsertLine(document, NameDefinition.Activity + ": " + actItem.DefName + "\n", titleTextConfiguration);
                    InsertLine(document, actItem.Description + "\n\n", Global.NormalStyle);
                }
              
                Global.BackgroundWorkerReportProgress(_generateReportBackGroundWorker, progressValue, CommonUtilities.GetStepString(_operationName, curStep, totalSteps) + " Adding Word file appendix for cost object: \"" + coDefName + "\" Resources");
                foreach (ResItem resItem in appendixItem.ResItems)
                {
                    InsertLine(document, NameDefinition.Resource + ": " + resItem.DefName + "\n", titleTextConfiguration);
                    InsertLine(document, resItem.Description + "\n\n", Global.NormalStyle);
                }
                InsertLine(document, "\n\n", Global.NormalStyle);

                cnt++;
            }
        }

        /// <summary>
        /// Groups appendix entries by cost object definition name from the main table, keeping for
        /// each the first description seen per input, activity definition and resource definition.
        /// Rows with a mapping item id are used when any exist; otherwise all rows are.
        /// </summary>
        private Dictionary<string, AppendixItem> CreatAppendixItemsDict()
        {
            var rows = _reportDataSource.MainDataTable.AsEnumerable().Where(r => r.Field<string>(NameDefinition.MappingItemID) != null);
            // Falls back to every row when no row has a mapping item id, e.g. data without a
            // mapping.
            if (rows.Count() == 0)
            {
                rows = _reportDataSource.MainDataTable.AsEnumerable();
            }
            Dictionary<string, AppendixItem> appendixItemsDict = new Dictionary<string, AppendixItem>();
            foreach (DataRow row in rows)
            {
                string coDefName = row[NameDefinition.CostObjectDefinitionName].ToString();
                // One AppendixItem per definition name, created the first time the name is met.
                if (!appendixItemsDict.ContainsKey(coDefName))
                {
                    appendixItemsDict.Add(coDefName, new AppendixItem());
                }
                AppendixItem appendixItem = appendixItemsDict[coDefName];

                // Note: Decrarive Analytics/TEDD BOE will not have CER columns
                if (this._reportConfiguration.HasCERColumns())
                {
                    string inputName = row[NameDefinition.InputName].ToString();
                    // Empty input names are skipped and a name already listed keeps its first
                    // description; the search is linear over the items collected so far.
                    if (inputName.Length != 0 && appendixItem.InputItems.FirstOrDefault(s => s.Name == inputName) == null)
                    {
                        InputItem inputItem = new InputItem();
                        inputItem.Name = inputName;
                        inputItem.Description = row[NameDefinition.InputDescription].ToString();

                        appendixItem.InputItems.Add(inputItem);
                    }
                }

                string actDefName = row[NameDefinition.ActivityDefinitionName].ToString();
                // Activity and resource definitions are deduplicated by name the same way, without
                // an empty-name check.
                if (appendixItem.ActItems.FirstOrDefault(s => s.DefName == actDefName) == null)
                {
                    ActItem actItem = new ActItem();
                    actItem.DefName = actDefName;
                    actItem.Description = row[NameDefinition.ActivityDescription].ToString();
                    appendixItem.ActItems.Add(actItem);
                }

                string resDefName = row[NameDefinition.ResourceDefinitionName].ToString();
                if (appendixItem.ResItems.FirstOrDefault(s => s.DefName == resDefName) == null)
                {
                    ResItem resItem = new ResItem();
                    resItem.DefName = resDefName;
                    resItem.Description = row[NameDefinition.ResourceDescription].ToString();
                    appendixItem.ResItems.Add(resItem);
                }
            }
            return appendixItemsDict;
        }

        /// <summary>
        /// Writes one transposed activity table of activity id, item, activity name and share of
        /// section cost, under a heading whose style depends on the contents options.
        /// </summary>
        private void WriteActivity(Word.Document document, DataTable sectionDataTable, DataTable activitiesForThisSection)
        {
            DataTable activities = new DataTable();
            activities.Columns.Add(NameDefinition.ActivityID, typeof(string));
            activities.Columns.Add(NameDefinition.Item, typeof(string));
            activities.Columns.Add(NameDefinition.ActivityName, typeof(string));
            activities.Columns.Add(NameDefinition.PercentageOfTotal, typeof(double));

            // Add single row activity
            DataRow row1 = activitiesForThisSection.Rows[0];
            string costObjectName = _reportConfiguration.GetCostObjectColName();
            string activityName = _reportConfiguration.GetActivityColName();
            string costColName = _reportConfiguration.GetCostColName();
            // Sum over double? ignores null costs, so rows with empty cost cells add nothing to
            // either total.
            double totalCost = activitiesForThisSection.AsEnumerable().Sum(row => row.Field<double?>(costColName)) ?? 0;
            double sectionTotal = sectionDataTable.AsEnumerable().Sum(row => row.Field<double?>(costColName)) ?? 0;

            DataRow row2 = activities.NewRow();
            row2[NameDefinition.ActivityID] = row1[NameDefinition.ActivityID].ToString();
            row2[NameDefinition.Item] = row1[costObjectName].ToString();
            row2[NameDefinition.ActivityName] = row1[activityName].ToString();
            // Share of the section's cost, e.g. activity rows totalling 150 in a section totalling
            // 600 give 0.25, which the P2 format in GetValueWithFormat shows as a percentage with
            // two decimals.
            row2[NameDefinition.PercentageOfTotal] = totalCost / sectionTotal;
            activities.Rows.Add(row2);

            // Note: Mapping not used              
            this.InsertLine(document, "\n", Global.NormalStyle);
            TextConfiguration activityParagraphHeaderStyle = Global.ParagraphHeaderStyle;
            if (_reportConfiguration.UserConfiguration.Options.ActivityTOC)
            {
                // Activity headings use Heading3 when the first-level option is set or the section
                // came from an attribute group, otherwise Heading2.
                if (_reportConfiguration.UserConfiguration.Options.FirstLevel || _useAttribute)
                {
                    activityParagraphHeaderStyle = Global.Heading3Style;
                }
                else
                {
                    activityParagraphHeaderStyle = Global.Heading2Style;
                }
                // Heading lines are written without a trailing newline, unlike the plain
                // paragraph-header variant below.
                this.InsertLine(document, NameDefinition.Activity + ": " + activities.Rows[0][NameDefinition.ActivityID] + " " + activities.Rows[0][NameDefinition.ActivityName], activityParagraphHeaderStyle);
            }
            else
            {
                this.InsertLine(document, NameDefinition.Activity + ": " + activities.Rows[0][NameDefinition.ActivityID] + " " + activities.Rows[0][NameDefinition.ActivityName] + "\n", activityParagraphHeaderStyle);
            }

            TableConfiguration activityTableConfiguration = new TableConfiguration();
            // Transposed so the single activity row is shown as label and value pairs.
            activityTableConfiguration.Transpose = true;
            this.WriteTable(document, activities, activityTableConfiguration);
        }

        /// <summary>
        /// Builds the resources table of one activity: a row per resource id with start and end
        /// dates, labor hours, labor, material and ODC costs and their total, then distribution
        /// types when there is no mapping, and a bottom total row. Rows of one resource must be
        /// adjacent in the input, since a new output row starts whenever the id differs from the
        /// previous row's.
        /// </summary>
        private void WriteResources(Word.Document document, DataTable activitiesForThisSection)
        {
            // Works on a copy so the added columns do not reach the caller's table; newTable then
            // clones this extended schema without its rows.
            DataTable resourcesForThisActivity = activitiesForThisSection.Copy();

            // Distribution type is a column only without a mapping, where it is filled from the
            // direct-rates table.
            if (!_reportConfiguration.UserConfiguration.HasMapping())
            {
                resourcesForThisActivity.Columns.Add(NameDefinition.DistributionType, typeof(string));
            }
            resourcesForThisActivity.Columns.Add(NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours), typeof(double));
            resourcesForThisActivity.Columns.Add(NameDefinition.GetItemWithUnit(NameDefinition.Labor, _reportConfiguration.CurrencySymbol), typeof(double));
            resourcesForThisActivity.Columns.Add(NameDefinition.GetItemWithUnit(NameDefinition.Material, _reportConfiguration.CurrencySymbol), typeof(double));
            resourcesForThisActivity.Columns.Add(NameDefinition.GetItemWithUnit(NameDefinition.ODC, _reportConfiguration.CurrencySymbol), typeof(double));
            resourcesForThisActivity.Columns.Add(NameDefinition.GetItemWithUnit(NameDefinition.Total, _reportConfiguration.CurrencySymbol), typeof(double));

            // Labor hours come from the fixed Labor column under a mapping, else from the
            // configuration's labor column; cost, id and name columns come from the configuration
            // in both cases.
            string laborColName = _reportConfiguration.GetLaborColName();
            string resIdColName = _reportConfiguration.GetGroupByIdColName();
            if (_reportConfiguration.UserConfiguration.HasMapping())
            {
                laborColName = NameDefinition.Labor;
            }

            string costColName = _reportConfiguration.GetCostColName();
            string resColName = _reportConfiguration.GetGroupByColName();

            DataTable newTable = resourcesForThisActivity.Clone();
            string previousResId = string.Empty;
            double labor = 0;
            double laborCost = 0;
            double materialCost = 0;
            double odcCost = 0;
            DataRow newRow = null;
            // The last resource's sums are written after the loop ends, since no id change follows
            // it.
            for (int i = 0; i < resourcesForThisActivity.Rows.Count; i++)
            {
                // Note: activity is same affiliation
                DataRow row = resourcesForThisActivity.Rows[i];
                string resourceId = row[resIdColName].ToString();
                string resourceName = row[resColName].ToString();
                string resourceType = row[NameDefinition.ResourceType].ToString();
                // A change of resource id closes the previous row with its sums and opens a new
                // one, e.g. ids R1, R1, R2 give two rows.
                if (previousResId != resourceId)
                {
                    if (i > 0)
                    {
                        // Write to last record
                        FillCostsInResourceReportTableRow(newRow, labor, laborCost, materialCost, odcCost);
                    }

                    // Starting a new row;
                    newRow = newTable.NewRow();
                    newRow[resIdColName] = resourceId;
                    newRow[resColName] = resourceName;
                    // Dates come from the first row of each resource; Convert.ToDateTime throws on
                    // DBNull.
                    newRow[NameDefinition.StartDate] = Convert.ToDateTime(row[NameDefinition.StartDate]);
                    newRow[NameDefinition.EndDate] = Convert.ToDateTime(row[NameDefinition.EndDate]);
                    newTable.Rows.Add(newRow);
                    previousResId = resourceId;

                    // Start new record
                    labor = 0;
                    laborCost = 0;
                    materialCost = 0;
                    odcCost = 0;
                }

                double cost = 0;
                // A null cost counts as 0.
                if (row[costColName] != DBNull.Value)
                {
                    cost = Convert.ToDouble(row[costColName]);

                }
                // Costs go to the bucket of the row's resource type, and types other than labor,
                // material and ODC add nothing; hours are summed only for labor rows, e.g. labor
                // rows of 10 and 5 hours give 15.
                if (resourceType == NameDefinition.Labor)
                {
                    laborCost += cost;

                    if (row[laborColName] != DBNull.Value)
                    {
                        labor += Convert.ToDouble(row[laborColName]);
                    }
                }
                else if (resourceType == NameDefinition.Material)
                {
                    materialCost += cost;
                }
                else if (resourceType == NameDefinition.ODC)
                {
                    odcCost += cost;
                }
            }
            // Fill up the new table
            FillCostsInResourceReportTableRow(newRow, labor, laborCost, materialCost, odcCost);

            // Rename columns
            CommonUtilities.AdjustColumns(newTable, _reportConfiguration.CreateResourceReportTableColumnDict());
            // Note: Mapping not used
            if (!_reportConfiguration.UserConfiguration.HasMapping())
            {
                // Each resource's distribution type is looked up by ResourceID in the direct-rates
                // table; a missing resource stops the report with an exception naming it and the
                // worksheet.
                foreach (DataRow row in newTable.Rows)
                {
                    string resourceId = row[NameDefinition.ResourceID].ToString();
                    DataRow temp = _reportDataSource.DirectRatesDataTable.AsEnumerable().Where(r => r.Field<string>(NameDefinition.ResourceID) == resourceId)
                                                                        .FirstOrDefault();
                    if (temp == null)
                    {
                        throw new Exception("Can't find the resource " + resourceId + " in " + NameDefinition.WorksheetDirectRates + " worksheet!");
                    }
                    row[NameDefinition.DistributionType] = temp[NameDefinition.DistributionType].ToString();
                }
            }
            // The bottom total row is labelled through the Name column.
            CommonUtilities.AddBottomTotalRow(newTable, NameDefinition.Name);

            // Write Resources
            // Note: Sensitivity value should not be formatted
            this.InsertLine(document, "\n", Global.NormalStyle);
            this.InsertLine(document, NameDefinition.Resources + "\n", Global.ParagraphHeaderStyle);

            TableConfiguration resourceTableConfiguration = new TableConfiguration();

            this.WriteTable(document, newTable, resourceTableConfiguration);
        }

        /// <summary>
        /// Writes the accumulated sums into a resource row; the total is labor cost plus material
        /// plus ODC, e.g. 500 + 200 + 0 = 700, and hours are not part of it. A null row, as when
        /// the activity had no rows, is ignored.
        /// </summary>
        private void FillCostsInResourceReportTableRow(DataRow newRow, double labor, double laborCost, double materialCost, double odcCost)
        {
            // Note: put labor first because labor is the default cost driver
            if (newRow == null)
            {
                return;
            }
            newRow[NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours)] = labor;
            newRow[NameDefinition.GetItemWithUnit(NameDefinition.Labor, _reportConfiguration.CurrencySymbol)] = laborCost;
            newRow[NameDefinition.GetItemWithUnit(NameDefinition.Material, _reportConfiguration.CurrencySymbol)] = materialCost;
            newRow[NameDefinition.GetItemWithUnit(NameDefinition.ODC, _reportConfiguration.CurrencySymbol)] = odcCost;
            newRow[NameDefinition.GetItemWithUnit(NameDefinition.Total, _reportConfiguration.CurrencySymbol)] = laborCost + materialCost + odcCost;
        }

        /// <summary>
        /// Writes the CER results of a sensitivity that match the cost object's CER selection: same
        /// x-axis item and, for activity or resource groups, the given activity or one of its
        /// resources. The first match is preceded by the cost driver table and a CER Data header;
        /// each match then gets an info table and, when enabled, its historical data. Results whose
        /// equation is y=0 are skipped.
        /// </summary>
        private void WriteCERDataForThisCO(Word.Document document, Sensitivity sensitivity, CERSelectionForCostObject cerSelectionForCo, string actName, List<string> distinctResourceNames)
        {
            // Note: Sensitivity value should not be formatted
            // Note: TableStyle "Light Shading Accent 1" use default style values of row 1 as header
            // Even though, cerSelectionForCo contains all needed data this method will use the sensitivity object only since it wraps a permution of CER relationship by its InputName, YAxisItemName and XAxisItemName
            bool cdTableCreated = true;
            foreach (KeyValuePair<Tuple<string, string>, SensitivityResult> item in sensitivity.XItemYItemToBytesDict)
            {
                Tuple<string, string> xAxisItemNamAndYAxisItemNameKey = item.Key;
                SensitivityResult sensitivityResult = item.Value;

                // Find and Selected the Cost Element Relationship belonging to this cost object and XAxisItemName and activity selected and YAxisItem is in the selected item name group name (activity/resource)
                // Case 1: Activity CER
                // Case: XAxisItemName == Activity för both XAxisItemName and YAxisItemName 
                //       YAxisItemName is an activity in the selected Activities Activity2 within Activity3 then ignore all other YAxisItemName activities cases such as Activity1, Activity2 and Activity4 within Activity3
                // Case 2: Resource CER
                // Case: YAxisItemName is a resource within the selected activity Act with XAxisItemName == Activity   
                if (xAxisItemNamAndYAxisItemNameKey.Item1 != cerSelectionForCo.XAxisItemName)
                {
                    // Only results for the selected x-axis item are considered.
                    continue;
                }
                if (cerSelectionForCo.YAxisItemGroupShortName == NameDefinition.ShortGroupNameActivities)
                {
                    if (xAxisItemNamAndYAxisItemNameKey.Item2 != actName)
                    {
                        continue;
                    }
                }
                else if (cerSelectionForCo.YAxisItemGroupShortName == NameDefinition.ShortGroupNameResources)
                {
                    // Resource y-axis names are split into activity and resource parts by
                    // CommonUtilities.SplitItemFullName; the activity must be the current one and
                    // the resource one of its resources.
                    Tuple<string, string> actNameAndResName = CommonUtilities.SplitItemFullName(xAxisItemNamAndYAxisItemNameKey.Item2);
                    if (actNameAndResName.Item1 != actName || !(distinctResourceNames.Contains(actNameAndResName.Item2)))
                    {
                        continue;
                    }
                }
                // Spaces are removed before comparing, so y = 0 and y=0 are both skipped.
                if (sensitivityResult.LiteralEquation.Replace(" ", string.Empty) == "y=0")
                {
                    // Don't include since there is no data
                    continue;
                }

                // Note: LSEC will at most have one cost driver per cost object since it's a grid of CERs
                if (cdTableCreated)
                {
                    // Cost Driver Table
                    WriteCostDriver(document, sensitivity);
                    // Write the CER Table Label in the Document
                    this.InsertLine(document, "\n", Global.NormalStyle);
                    this.InsertLine(document, NameDefinition.CERData + "\n", Global.ParagraphHeaderStyle);
                    // Cleared so later matches get only a blank line between them.
                    cdTableCreated = false;
                }
                else
                {
                    this.InsertLine(document, "\n", Global.NormalStyle);
                }

                WriteHistoricalInfo(document, item, cerSelectionForCo);
                WriteHistoricalData(document, item);
            }
        }

        /// <summary>
        /// Builds and writes the transposed info table of one CER: item id (not for metric or
        /// cost-object groups), item name, equation, x value, calculated y value and, when charts
        /// are on, the chart bytes. Column labels follow the y- and x-axis groups; an unknown y
        /// group throws.
        /// </summary>
        private void WriteHistoricalInfo(Word.Document document, KeyValuePair<Tuple<string, string>, SensitivityResult> item, CERSelectionForCostObject cerSelectionForCo)
        {
            DataTable historicalInfoTable = new DataTable();
            string coIdColName = string.Empty;
            string itemColName = string.Empty;
            string valueName = string.Empty;
            string calculatedValueName = string.Empty;
            string yAxisItemId = string.Empty;

            string yAxisItemFullName = item.Key.Item2;

            // Get the coIdColName/itemColName for current CER
            // Note: yAxisItemName is of form parent.yAxisItemName e.g. act.resource
            // Note: ValueName for new YAxisItem needs to be updated
            // Note: YAxisItemGroupShortName and YAxisItemName combo defines the CER
            if (cerSelectionForCo.YAxisItemGroupShortName == NameDefinition.ShortGroupNameResources)
            {
                coIdColName = NameDefinition.ResourceID;
                itemColName = NameDefinition.ResourceName;
                if (cerSelectionForCo.YAxisItemShortName == NameDefinition.ShortNameResourceCosts)
                {
                    calculatedValueName = NameDefinition.CalculatedResourceCost;
                }
                else if (cerSelectionForCo.YAxisItemShortName == NameDefinition.ShortNameResourceLaborRequirements)
                {
                    calculatedValueName = NameDefinition.CalculatedResourceHours;
                }

                // The y-axis name has the form activity.resource and is split into those two parts
                // to find the resource's row.
                Tuple<string, string> actAndResName = CommonUtilities.SplitItemFullName(yAxisItemFullName);
                string activitiyName = actAndResName.Item1;
                string resourceName = actAndResName.Item2;
                // The first main-table row with the selection's cost object id, activity and
                // resource supplies the resource id; none found throws ErrorCantFindCostObject.
                DataRow row = _reportDataSource.MainDataTable
                    .AsEnumerable()
                    .FirstOrDefault(r => r[NameDefinition.CostObjectID].ToString() == cerSelectionForCo.CostObjectId && r[NameDefinition.Activity].ToString() == activitiyName && r[NameDefinition.Resource].ToString() == resourceName);
                if (row == null)
                {
                    throw new Exception(NameDefinition.ErrorCantFindCostObject);
                }
                yAxisItemId = row[NameDefinition.ResourceID].ToString();
            }
            else if (cerSelectionForCo.YAxisItemGroupShortName == NameDefinition.ShortGroupNameActivities)
            {
                coIdColName = NameDefinition.ActivityID;
                itemColName = NameDefinition.ActivityName;
                if (cerSelectionForCo.YAxisItemShortName == NameDefinition.ShortNameActivityCosts)
                {
                    calculatedValueName = NameDefinition.CalculatedActivityCost;
                }
                else if (cerSelectionForCo.YAxisItemShortName == NameDefinition.ShortNameActivityLaborRequirements)
                {
                    calculatedValueName = NameDefinition.CalculatedActivityHours;
                }

                // For activity CERs the whole y-axis name is the activity, matched against the
                // activity column.
                DataRow row = _reportDataSource.MainDataTable
                    .AsEnumerable()
                    .FirstOrDefault(r => r[NameDefinition.CostObjectID].ToString() == cerSelectionForCo.CostObjectId && r[NameDefinition.Activity].ToString() == yAxisItemFullName);
                if (row == null)
                {
                    throw new Exception(NameDefinition.ErrorCantFindCostObject);
                }
                yAxisItemId = row[NameDefinition.ActivityID].ToString();
            }
            else if (cerSelectionForCo.YAxisItemGroupShortName == NameDefinition.ShortGroupNameMetrics || cerSelectionForCo.YAxisItemGroupShortName == NameDefinition.ShortGroupNameCostObject)
            {
                // Note: Metric has no ID value. Intented that itemColName has value and coIdColName has no value for historical table header
                itemColName = NameDefinition.Metric;
                // Metric and cost-object CERs have no id column, so only the item column is added
                // below.
                calculatedValueName = NameDefinition.CalculatedMetricValue;
            }
            else
            {
                throw new Exception(NameDefinition.ErrorInvalidYAxisItem + yAxisItemFullName);
            }

            // Note: There is only one input value
            // Note: Cost, laborRequirement or metricValue result for Metric or activity or resource
            if (cerSelectionForCo.XAxisItemGroupShortName == NameDefinition.ShortGroupNameInputs)
            {
                // The x value label follows the x-axis group; an unmatched group leaves valueName
                // empty.
                valueName = NameDefinition.InputValue;
            }
            else if (cerSelectionForCo.XAxisItemGroupShortName == NameDefinition.ShortGroupNameResources)
            {
                valueName = NameDefinition.ResourceValue;
            }
            else if (cerSelectionForCo.XAxisItemGroupShortName == NameDefinition.ShortGroupNameActivities)
            {
                valueName = NameDefinition.ActivityValue;
            }
            else if (cerSelectionForCo.XAxisItemGroupShortName == NameDefinition.ShortGroupNameMetrics || cerSelectionForCo.XAxisItemGroupShortName == NameDefinition.ShortGroupNameCostObject)
            {
                valueName = NameDefinition.MetricValue;
            }


            // Notes: HistoricalInfo rows created for this current CER
            // Note: If item of interest is in the native BOE then it's label in the Word report is selected from the NameDefinition class
            // Note: If item of interest is a mapping item then it's label in the Word report is selected from the Mapping Structure Attributes DataTable
            // Row 1: <coIdColName> <itemColName> CER <calculatedValueName> <ValueName> 

            if (coIdColName != string.Empty)
            {
                historicalInfoTable.Columns.Add(coIdColName, typeof(string));
            }
            historicalInfoTable.Columns.Add(itemColName, typeof(string));
            historicalInfoTable.Columns.Add(NameDefinition.CER, typeof(string));
            historicalInfoTable.Columns.Add(valueName, typeof(double));
            historicalInfoTable.Columns.Add(calculatedValueName, typeof(double));
            historicalInfoTable.Columns.Add(NameDefinition.CERChart, typeof(Byte[]));

            DataRow rowColNames = historicalInfoTable.NewRow();
            // When no id column was chosen none was added, so this test skips the id cell.
            if (historicalInfoTable.Columns.Contains(coIdColName))
            {
                rowColNames[coIdColName] = yAxisItemId;
            }
            // The displayed name is derived from the full y-axis name by
            // CommonUtilities.GetYAxisItemName.
            rowColNames[itemColName] = CommonUtilities.GetYAxisItemName(yAxisItemFullName);
            rowColNames[NameDefinition.CER] = item.Value.Equation;
            rowColNames[valueName] = item.Value.XValue;
            rowColNames[calculatedValueName] = item.Value.CalculatedYValue;
            // Without the chart option the chart cell stays null.
            if (_reportConfiguration.UserConfiguration.Options.ShowChart)
            {
                rowColNames[NameDefinition.CERChart] = item.Value.Bytes;
            }
            historicalInfoTable.Rows.Add(rowColNames);

            TableConfiguration historicalTableConfiguration = new TableConfiguration();
            // IsCERData makes GetValueWithFormat keep full precision for the numeric values.
            historicalTableConfiguration.Transpose = true; // reverse the cols and rows of cerTable
            historicalTableConfiguration.IsCERData = true;
            this.WriteTable(document, historicalInfoTable, historicalTableConfiguration);
        }
        /// <summary>
        /// Writes the historical points behind a CER with observed, predicted and residual values,
        /// then the goodness of fit. Nothing is written unless the option is on and the historical
        /// data has exactly three columns; a y-axis column missing from that data throws.
        /// </summary>
        private void WriteHistoricalData(Word.Document document, KeyValuePair<Tuple<string, string>, SensitivityResult> item)
        {
            //Note: historical table is not to be written if not a dimension
            if (!_reportConfiguration.UserConfiguration.Options.ShowHistoricalDataTable || item.Value.HistoricalData == null || item.Value.HistoricalData.Columns.Count != 3) // not a Metric
            {
                // No HistoricalData to print
                return;
            }
            this.InsertLine(document, "\n" + NameDefinition.HistoricalData, Global.Heading2Style);

            // Prepare Historical Data Table for writing to Document
            DataTable historicalDataTable = item.Value.HistoricalData.Copy();
            // The observed column is the one named after the y-axis item.
            int valueIndex = historicalDataTable.Columns.IndexOf(item.Key.Item2);
            if (valueIndex < 0)
            {
                throw new Exception(NameDefinition.ErrorCantFindColumn + item.Key.Item2);
            }
            // Predicted and residual columns are added only for a valid equation; ExpectedYValue
            // is read by row index, so it needs one value per historical row.
            if (item.Value.HasValidEquation())
            {
                string predictedName = NameDefinition.Predicted + " " + historicalDataTable.Columns[valueIndex].ColumnName;
                historicalDataTable.Columns.Add(predictedName, typeof(double));
                string residualName = NameDefinition.Residual;
                historicalDataTable.Columns.Add(residualName, typeof(double));

                for (int i = 0; i < historicalDataTable.Rows.Count; i++)
                {
                    historicalDataTable.Rows[i][predictedName] = item.Value.ExpectedYValue[i];
                    // Residual is observed minus predicted, e.g. 120 observed against 100
                    // predicted gives 20.
                    historicalDataTable.Rows[i][residualName] = Convert.ToDouble(historicalDataTable.Rows[i][valueIndex]) - item.Value.ExpectedYValue[i];
                }
            }

            // Renamed after the predicted column was named, so that header keeps the bare item
            // name while this one gains the Observed prefix.
            historicalDataTable.Columns[valueIndex].ColumnName = NameDefinition.Observed + " " + historicalDataTable.Columns[valueIndex].ColumnName;

            // Note: Do not format any numeric values
            TableConfiguration historicalDataTableConfiguration = new TableConfiguration();
            historicalDataTableConfiguration.FormatAndStyle.ApplyStyleLastRow = false;
            // IsHistoricalDataTable makes GetValueWithFormat show two decimals for every value.
            historicalDataTableConfiguration.IsHistoricalDataTable = true;
            this.WriteTable(document, historicalDataTable, historicalDataTableConfiguration);

            WriteHistoricalDataGoodnessOfFit(document, item.Value);
        }

        /// <summary>
        /// Note: requires command line tool to output historical data as well as a goodness of fit (which it already does)
        /// </summary>        
        private void WriteHistoricalDataGoodnessOfFit(Word.Document document, SensitivityResult sensitivityResult)
        {
            // Note: Goodness of fit is not to be written if non-dimensional sensitivity
            if (sensitivityResult == null)
            {
                return;
            }
            // Needs expected values and three-column historical data; otherwise nothing is
            // written.
            if (sensitivityResult.ExpectedYValue == null || sensitivityResult.ExpectedYValue.Count == 0)
            {
                return;
            }
            if (sensitivityResult.HistoricalData == null || sensitivityResult.HistoricalData.Columns.Count != 3)// not a Metric
            {
                return;
            }

            // Columns 1 and 2 hold x and y; column 0 is not used for the fit.
            string xAxisName = sensitivityResult.HistoricalData.Columns[1].ColumnName;
            string yAxisName = sensitivityResult.HistoricalData.Columns[2].ColumnName;
            double[] xArray = sensitivityResult.HistoricalData.AsEnumerable().Select(r => r.Field<double>(xAxisName)).ToArray();
            double[] expectedValues = sensitivityResult.ExpectedYValue.ToArray();
            // Field<double> throws when a cell is null, so the fit needs complete x and y columns.
            double[] yArray = sensitivityResult.HistoricalData.AsEnumerable().Select(r => r.Field<double>(yAxisName)).ToArray();

            // The x and y arrays and the expected values go to CYVIZOGoodnessOfFit, whose
            // StandardError and R2 are copied into a one-row table.
            TPDotNetDll.Statistics.CYVIZOGoodnessOfFit goodnessOfFit = new TPDotNetDll.Statistics.CYVIZOGoodnessOfFit(xArray, yArray, expectedValues, true);
            DataTable historicalDataGofDataTable = new DataTable();
            historicalDataGofDataTable.Columns.Add(NameDefinition.StandardError, typeof(double));
            historicalDataGofDataTable.Columns.Add(NameDefinition.R2, typeof(double));
            DataRow row = historicalDataGofDataTable.NewRow();
            row[NameDefinition.StandardError] = goodnessOfFit.StandardError;
            row[NameDefinition.R2] = goodnessOfFit.R2;
            historicalDataGofDataTable.Rows.Add(row);

            this.InsertLine(document, "\n" + NameDefinition.GoodnessOfFit, Global.ParagraphHeaderStyle);

            // Note: Sensitivity value should not be formatted
            TableConfiguration historicalDataGofTableConfiguration = new TableConfiguration();
            historicalDataGofTableConfiguration.FormatAndStyle.ApplyStyleLastRow = false;
            historicalDataGofTableConfiguration.IsHistoricalDataTable = true;
            this.WriteTable(document, historicalDataGofDataTable, historicalDataGofTableConfiguration);
        }


        

        /// <summary>
        /// Writes a transposed one-row cost driver table whose columns and types come from the
        /// configuration; Name, DefaultValue, Value and Notes are filled from the sensitivity and
        /// any other configured column stays null. A null sensitivity writes nothing.
        /// </summary>
        private void WriteCostDriver(Word.Document document, Sensitivity sensitivity)
        {
            // Note: Sensitivity value should not be formatted
            // Note: TableStyle "Light Shading Accent 1" use default style values of row 1 as header
            if (sensitivity == null)
            {
                return;
            }

            DataTable costDriverTable = new DataTable();
            foreach (KeyValuePair<string, Type> kvp in _reportConfiguration.CostDriverColumnToDataTypeDict)
            {
                costDriverTable.Columns.Add(kvp.Key, kvp.Value);
            }

            DataRow row = costDriverTable.NewRow();
            // Value is the sensitivity's current x-axis value; a configured column with none of
            // the four names is left empty.
            foreach (DataColumn column in costDriverTable.Columns)
            {
                if (column.ColumnName == NameDefinition.Name)
                {
                    row[column] = sensitivity.XAxisItemName;
                }
                else if (column.ColumnName == NameDefinition.DefaultValue)
                {
                    row[column] = sensitivity.DefaultValue;
                }
                else if (column.ColumnName == NameDefinition.Value)
                {
                    row[column] = sensitivity.CurrentValue.XAxisValue;
                }
                else if (column.ColumnName == NameDefinition.Notes)
                {
                    row[column] = sensitivity.InputNotes;
                }
            }
            costDriverTable.Rows.Add(row);

            this.InsertLine(document, "\n", Global.NormalStyle);
            this.InsertLine(document, NameDefinition.CostDrivers + "\n", Global.ParagraphHeaderStyle);

            TableConfiguration costDriverTableConfiguration = new TableConfiguration();
            costDriverTableConfiguration.Transpose = true;
            // IsCostDrivers makes numeric cells use the round-trip R format in GetValueWithFormat.
            costDriverTableConfiguration.IsCostDrivers = true;
            this.WriteTable(document, costDriverTable, costDriverTableConfiguration);
        }

        // Note: this method writes sensitivity sweep result from the command line tool
        private void WriteSensitivityAnalysis(Word.Document document, Sensitivity sensitivity)
        {
            // Writes a transposed one-row table of input name, output name, equation and chart for
            // a sensitivity under a header naming its x-axis item; equation and chart stay empty
            // when no result exists for its own (x, y) pair.
            this.InsertLine(document, "\n", Global.NormalStyle);
            this.InsertLine(document, NameDefinition.SensitivityAnalysis + ": " + sensitivity.XAxisItemName + "\n", Global.ParagraphHeaderStyle);

            DataTable sensitivityAnalysisTable = new DataTable();
            sensitivityAnalysisTable.Columns.Add(NameDefinition.InputName, typeof(string));
            sensitivityAnalysisTable.Columns.Add(NameDefinition.OutputName, typeof(string));
            sensitivityAnalysisTable.Columns.Add(NameDefinition.Equation, typeof(string));
            sensitivityAnalysisTable.Columns.Add(NameDefinition.SensitivityAnalysisChart, typeof(Byte[]));

            DataRow row = sensitivityAnalysisTable.NewRow();
            row[NameDefinition.InputName] = sensitivity.XAxisItemName;
            row[NameDefinition.OutputName] = sensitivity.YAxisItemName;
            Tuple<string, string> xAxisYAxisTuple = new Tuple<string, string>(sensitivity.XAxisItemName, sensitivity.YAxisItemName);
            if (sensitivity.XItemYItemToBytesDict.ContainsKey(xAxisYAxisTuple))
            {
                row[NameDefinition.Equation] = sensitivity.XItemYItemToBytesDict[xAxisYAxisTuple].Equation;
                row[NameDefinition.SensitivityAnalysisChart] = sensitivity.XItemYItemToBytesDict[xAxisYAxisTuple].Bytes;
            }

            sensitivityAnalysisTable.Rows.Add(row);

            TableConfiguration sensitivityAnalysisTableConfiguration = new TableConfiguration();
            sensitivityAnalysisTableConfiguration.Transpose = true;
            sensitivityAnalysisTableConfiguration.IsSensitivityData = true;
            this.WriteTable(document, sensitivityAnalysisTable, sensitivityAnalysisTableConfiguration);
        }

        /// <summary>
        /// Inserts the images of a transposed two-column table into their cells and scales each to
        /// fill the space beside the label column. Usable width is page width less both margins,
        /// e.g. 612 - 72 - 72 = 468 points; with a 156-point first column an image gets 312 points,
        /// and an 800 by 600 image scaled by 0.39 becomes 234 points high. Tables that are not
        /// transposed are left alone.
        /// </summary>
        private void FillImage(Word.Document document, Word.Table table, TableConfiguration tableConfiguration, Dictionary<Tuple<int, int>, System.Drawing.Image> coordinatesToImageDict)
        {
            if (tableConfiguration.Transpose)
            {

                // Note: Fill a cell totally with the image
                // Note: Convert byte array to image

                // Computer the total width for after a file reopen
                // Note: page width is a preset to PageWidth
                float pageWidthAdjusted = PageWidth - LeftMargin - RightMargin;

                foreach (KeyValuePair<Tuple<int, int>, System.Drawing.Image> cellAndImagepair in coordinatesToImageDict)
                {
                    // Dictionary keys are zero-based and shifted to Word's one-based cells.
                    int actualRow = cellAndImagepair.Key.Item1 + 1;
                    int actualCol = cellAndImagepair.Key.Item2 + 1;
                    System.Drawing.Image image = cellAndImagepair.Value;
                    // save as png; other three formats caused exception on saving
                    string currentImageFilePath = Path.GetTempPath() + string.Format("{0}{1}", new Guid(), NameDefinition.ExtensionJPEG);
                    // Word inserts pictures from a file, so each image is written to the temp
                    // folder first and deleted after sizing.
                    image.Save(currentImageFilePath);
                    // AddPicture with LinkToFile false and SaveWithDocument true embeds the
                    // picture, so the temp file can be removed afterwards.
                    Word.InlineShape shape = table.Cell(actualRow, actualCol).Range.InlineShapes.AddPicture(currentImageFilePath, false, true, System.Type.Missing);
                    // Note: Table must be the format of a two-column table with the first being the header and the second being the image
                    // Note: First column should represent about 33% of the page width 
                    if (table.Columns.Count != 2)
                    {
                        // A table without exactly two columns stops the report with an exception
                        // naming the column count.
                        throw new Exception(String.Format("{0}: {1}", NameDefinition.ErrorInvalidNumberOfTable, table.Columns.Count));
                    }
                    float desiredWidth2 = pageWidthAdjusted - table.Columns[1].Width;
                    // One ratio scales both sides, keeping the image's aspect ratio.
                    float conversionRatio = desiredWidth2 / image.Width;
                    shape.Width = desiredWidth2; // Width of image
                    shape.Height = image.Height * conversionRatio; // Height of image
                    File.Delete(currentImageFilePath);
                }
            }
        }

        /// <summary>
        /// Get the string value with required numeric format
        /// </summary>
        /// <returns>Formated string value</returns>
        private string GetValueWithFormat(string columnName, object value, TableConfiguration tableConfiguration)
        {
            // Chooses a numeric format for a cell. Table flags win over column names: historical
            // tables use N2, CER, cost-driver and sensitivity tables the round-trip R format;
            // otherwise labor hours and Calculated columns use N2, percentage columns P2 and
            // everything else N0. value must be a boxed double, as any other boxed type throws
            // InvalidCastException; e.g. 1234.567 gives 1,234.57 with N2 and 1,235 with N0 where
            // commas group thousands.
            if (tableConfiguration.IsHistoricalDataTable)
            {
                return ((double)value).ToString("N2");
            }
            else if (tableConfiguration.IsCERData || tableConfiguration.IsCostDrivers || tableConfiguration.IsSensitivityData)
            {
                // Note: R means round-trip with an invariant culture (i.e. period is the decimal symbol)
                return ((double)value).ToString("R");
            }

            if (columnName == NameDefinition.GetItemWithUnit(NameDefinition.Labor, NameDefinition.Hours) || columnName.StartsWith(NameDefinition.Calculated))
            {
                return ((double)value).ToString("N2");
            }
            else if (columnName == NameDefinition.PercentageAssigned || columnName == NameDefinition.PercentageOfTotal)
            {
                // Percentage need to a decimal value in excel rather than a real percentage
                return ((double)value).ToString("P2");
            }
            else
            {
                return ((double)value).ToString("N0");
            }
        }

        /// <summary>
        /// Replace newline and tab characters with NameDefinition.ReplaceStringNewline or NameDefinition.ReplaceStringTab
        /// </summary>
        /// <param name="row">row index (starts from 0)</param>
        /// <param name="col">column index (starts from 0)</param>
        private string AdjustStringValue(string stringValue, int row, int col, HashSet<Tuple<int, int>> newLineHashSet, HashSet<Tuple<int, int>> tabHashSet)
        {
            // Encodes line breaks and tabs in text bound for a table cell as placeholders and
            // records the zero-based cell in the matching hash set, so UpdateTableValues can
            // restore them in Word. A text a, \r\n, b, \n, c becomes a, the \r\n placeholder, b,
            // the \n placeholder, c, with the cell recorded once since the set ignores duplicates.
            string rtnStr = stringValue;

            if (rtnStr.Contains("\r\n"))
            {
                // Note: "\r" or "\n" is not allowed as valid characters in xml schema so value is encoded
                Tuple<int, int> rowCol = new Tuple<int, int>(row, col);
                newLineHashSet.Add(rowCol);
                rtnStr = rtnStr.Replace("\r\n", NameDefinition.ReplaceStringNewline2);
            }

            // Runs after the \r\n replacement, so only lone newlines remain to be matched here.
            if (rtnStr.Contains("\n"))
            {
                // Note: "\r" or "\n" is not allowed as valid characters in xml schema so value is encoded
                Tuple<int, int> rowCol = new Tuple<int, int>(row, col);
                newLineHashSet.Add(rowCol);
                rtnStr = rtnStr.Replace("\n", NameDefinition.ReplaceStringNewline);
            }

            // Tabs are recorded in their own set, since UpdateTableValues restores them
            // separately.
            if (rtnStr.Contains("\t"))
            {
                Tuple<int, int> rowCol = new Tuple<int, int>(row, col);
                tabHashSet.Add(rowCol);
                rtnStr = rtnStr.Replace("\t", NameDefinition.ReplaceStringTab);
            }

            return rtnStr;
        }

        /// <summary>
        /// Creates the appropriate Bookmark name from any given name.
        /// </summary>
        /// <param name="bookmarkName">Name you want to convert to a valid bookmark name</param>
        /// <returns>Valid bookmark name, or the given value if it is null or empty</returns>
        private string GetValidBookmarkName(string bookmarkName)
        {
            // Do not change blank or empty names
            if (string.IsNullOrEmpty(bookmarkName))
            {
                // Null or empty names are returned as given.
                return bookmarkName;
            }

            // Change any dots to underscores
            return bookmarkName.Replace(".", "_");
        }

        /// <summary>
        /// Given a string strip out the end of cell marker
        /// </summary>
        /// <param name="text">text to strip</param>
        /// <returns>String with end of cell marker removed</returns>
        private string GetStripCellText(string text)
        {
            // Word ends every cell's text with \r\a, the end-of-cell marker; removing it gives the
            // visible text.
            return text.Replace("\r\a", "");
        }

        private void PreDocumentFormatAdjust(Word.Document document)
        {
            // Single spacing with no space after is set before any content is written, so the text
            // inserted afterwards starts with these paragraph settings.
            this.SetParagraphLineSpacing(document);
        }

        private void PostDocumentFormatAdjust(Word.Document document)
        {
            // Contents are refreshed before page numbers are added; WriteWordReport calls this
            // only after every section is written.
            this.UpdateTableOfContents(document);
            this.AddPageNumbers(document);
        }

        private void UpdateTableOfContents(Word.Document document)
        {
            // Index 1 is the first table of contents, as Word collections are one-based; Update
            // rebuilds its entries and page numbers from the current headings.
            document.TablesOfContents[1].Update();
        }

        // Note: create a page number field (e.g." Page 1 of 25")
        private void AddPageNumbers(Word.Document document)
        {
            // Types a right-aligned Page x of y line into the footer through the active window's
            // selection, using PAGE and NUMPAGES fields so Word fills in the numbers, e.g. Page 3
            // of 25; Missing.Value fills the optional field arguments.
            object missing = System.Reflection.Missing.Value;
            Word.Window window = document.Application.ActiveWindow;
            // Switching SeekView to the current page footer moves the selection into that footer,
            // where the text below lands.
            window.ActivePane.View.SeekView = Word.WdSeekView.wdSeekCurrentPageFooter;
            window.ActivePane.Selection.Paragraphs.Alignment = Word.WdParagraphAlignment.wdAlignParagraphRight;
            window.Selection.TypeText(NameDefinition.Page + " ");

            object fieldPage = Word.WdFieldType.wdFieldPage;
            window.Selection.Fields.Add(window.Selection.Range, ref fieldPage, ref missing, ref missing);

            window.Selection.TypeText(" " + NameDefinition.Of + " ");

            object fieldPages = Word.WdFieldType.wdFieldNumPages;
            window.Selection.Fields.Add(window.Selection.Range, ref fieldPages, ref missing, ref missing);
        }

        private void SetParagraphLineSpacing(Word.Document document)
        {
            // Both settings act on the active window's selection rather than on a document range.
            document.Application.ActiveWindow.Selection.ParagraphFormat.LineSpacingRule = Word.WdLineSpacing.wdLineSpaceSingle;
            document.Application.ActiveWindow.Selection.ParagraphFormat.SpaceAfter = 0.0f;
        }
    }
}
