using System.Collections.Generic;
using System.Linq;
using TruePlanningXLBrain;
using TruePlanningXLDAL;
using TruePlanningXLDomain;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXL.Tests
{
    /// <summary>
    /// Does the add-in host's part in the tests: wires the engine as the add-in's TpXlEngine does,
    /// keeps the workbook's sheets in memory, answers the brain's sheet reads as the add-in's
    /// ExcelEngine does, and records every command and message.
    /// </summary>
    public class ExcelHost
    {
        /// <summary>The brain is one per process, so the tests share one host.</summary>
        public static readonly ExcelHost Instance = new ExcelHost();

        public const string TPVersion = "TruePlanning_16_4";
        public readonly Dictionary<string, ExcelData> Sheets = new Dictionary<string, ExcelData>();
        public readonly List<ExcelSheetInfo> Commands = new List<ExcelSheetInfo>();
        public readonly List<string> Messages = new List<string>();
        public string Selected = "";
        public readonly EngineBucket eb = new EngineBucket();
        public readonly IBrain Brain;
        public readonly MainViewModel VM;

        private ExcelHost()
        {
            // The cost tool's client key, as its installation leaves it.
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\PRICE Systems\" + TPVersion).Dispose();
            eb.myLog = new LogManager(TPVersion);
            eb.myMsg = new MsgDispenser();
            eb.myMsg.SendMsgEvent += (s, e) => Messages.Add(e.msg);
            eb.myMsg.ErrorMsgEvent += (s, e) => Messages.Add("Error: " + e.Msg + " " + e.Details);
            eb.myMsg.AskYesNoEvent += (s, e) => Brain.SetYesNo(true);
            eb.myFB = new FileBridge();
            eb.myXB = new XmlBridge();
            eb.myReg = new RegBridge(TPVersion);
            eb.myCmd = new CmdDispenser();
            eb.myCmd.ExcelCmdEvent += (s, e) => Excel(e.mySI);
            // The add-in's resource table: a key stands for its own text here.
            eb.myCmd.GetResEvent += (s, e) => Brain.SetResourceValue(e.resourceId);
            Brain = TruePlanningXLBrain.Brain.GetBrains(eb);
            Brain.SetCurTPVersion(TPVersion);
            VM = new MainViewModel(Brain, TPVersion);
            // As the add-in does, the dialogs' forms are wired to their view models but not shown.
            VM.LaunchMainViewInpMetDialogEvent += (s, e) => e.selView.SetSelectInpMetForm(new SelectionForm());
            VM.LaunchSetupCalibrationEvent += (s, e) => e.calView.InitailzeForm(new SelectionForm());
            VM.LaunchTemporalsEvent += (s, e) => e.tempView.SetSelTemporalForm(new SelectionForm());
            VM.SelectCalculatorsEvent += (s, e) => e.calcView.SetSelTemporalForm(new SelectionForm());
        }

        public static ExcelData Sheet(int cols, params object[] cells)
        {
            var sheet = new ExcelData();
            sheet.SetDataSize(cells.Length / cols, cols);
            for (int i = 0; i < cells.Length; i++)
            {
                sheet.SetCell(i / cols, i % cols, cells[i]);
            }
            return sheet;
        }

        public void Clear()
        {
            Sheets.Clear();
            Commands.Clear();
            Messages.Clear();
        }

        /// <summary>The first sheet whose cell A1 holds the id, as the add-in finds a sheet.</summary>
        public KeyValuePair<string, ExcelData> Find(string sheetId)
        {
            return Sheets.FirstOrDefault(s => s.Value.RowCnt > 0 && s.Value.ColCnt > 0 && System.Convert.ToString(s.Value.GetCell(0, 0)) == sheetId);
        }

        private static ExcelData Headers(string name, ExcelData sheet) => Rows(name, sheet, 2);

        /// <summary>As the add-in reads the headers of sheets by id: a first-row cell is kept only over a second-row one (A1, the id, always).</summary>
        private static ExcelData MappedHeaders(string name, ExcelData sheet)
        {
            var headers = Headers(name, sheet);
            for (int c = 1; c < headers.ColCnt; c++)
            {
                if (headers.RowCnt < 2 || headers.GetCell(1, c) == null) headers.SetCell(0, c, null);
            }
            return headers;
        }

        /// <summary>A copy of the sheet's first rows, as Excel hands a range's values.</summary>
        private static ExcelData Rows(string name, ExcelData sheet, int rows)
        {
            var copy = new ExcelData { SheetName = name, SheetId = System.Convert.ToString(sheet.GetCell(0, 0)) };
            copy.SetDataSize(System.Math.Min(rows, sheet.RowCnt), sheet.ColCnt);
            for (int r = 0; r < copy.RowCnt; r++)
            {
                for (int c = 0; c < sheet.ColCnt; c++)
                {
                    copy.SetCell(r, c, sheet.GetCell(r, c));
                }
            }
            return copy;
        }

        /// <summary>
        /// As the add-in does: the sheet's calibration columns go, then each source column replaces
        /// the sheet's column of the same header, or is appended.
        /// </summary>
        private static ExcelData ReplaceOrAppend(ExcelData sheet, ExcelData source, int headerRow)
        {
            var calibration = new[] { "Calibration Input B", "Calibration Target", "Calibration Input A", "Calibration Value", "Calibration Tolerance", "Calibration Max Tries", "Calibration Results", "Calibration Complete", "Calibration Not Run", "OK", "Failed", "Calibration Started" };
            var columns = Enumerable.Range(0, sheet.ColCnt).Where(c => !calibration.Contains(System.Convert.ToString(sheet.GetCell(0, c))))
                .Select(c => Enumerable.Range(0, sheet.RowCnt).Select(r => sheet.GetCell(r, c)).ToList()).ToList();
            for (int c = 0; c < source.ColCnt; c++)
            {
                object header = source.GetCell(headerRow, c);
                if (header == null) continue;
                var values = Enumerable.Range(0, source.RowCnt).Select(r => source.GetCell(r, c)).ToList();
                int target = columns.FindIndex(col => col.Count > headerRow && System.Convert.ToString(col[headerRow]) == header.ToString());
                if (target >= 0) columns[target] = values; else columns.Add(values);
            }
            var result = new ExcelData { SheetId = sheet.SheetId, SheetName = sheet.SheetName };
            result.SetDataSize(columns.Max(col => col.Count), columns.Count);
            for (int c = 0; c < columns.Count; c++)
            {
                for (int r = 0; r < columns[c].Count; r++) result.SetCell(r, c, columns[c][r]);
            }
            return result;
        }

        private void Excel(ExcelSheetInfo si)
        {
            Commands.Add(si);
            var found = Find(si.SheetId);
            switch (si.Command)
            {
                case "ExcelCmd_CheckForSheetById":
                    Brain.SetExcelData(found.Value == null ? null : new List<ExcelData>());
                    break;
                case "ExcelCmd_GetDataFromSheet":
                case "ExcelCmd_GetDataFromSheetNoHeaders":
                    if (found.Value != null)
                    {
                        Brain.SetExcelData(new List<ExcelData> { Rows(found.Key, found.Value, found.Value.RowCnt) });
                    }
                    break;
                case "ExcelCmd_GetHeadersFromSheet":
                    if (found.Value != null)
                    {
                        Brain.SetExcelData(new List<ExcelData> { Headers(found.Key, found.Value) });
                    }
                    break;
                case "ExcelCmd_GetDataFromSheetBySheetName":
                    if (Sheets.TryGetValue(si.GetSheetName(), out ExcelData named))
                    {
                        Brain.SetExcelData(new List<ExcelData> { Rows(si.GetSheetName(), named, named.RowCnt) });
                    }
                    break;
                case "ExcelCmd_GetHeadersFromTemporalSheetsWithId":
                case "ExcelCmd_GetHeadersFromCalculatorSheetsWithId":
                case "ExcelCmd_GetHeadersFromSheetsWithId":
                case "ExcelCmd_GetHeadersFromAllSheets":
                    string id = si.Command.Contains("Temporal") ? "Temporal Cost Object" : si.Command.Contains("Calculator") ? "Calculator" : si.SheetId;
                    Brain.SetExcelData(Sheets.Where(s => s.Value.RowCnt > 0 && (si.Command.Contains("All") || System.Convert.ToString(s.Value.GetCell(0, 0)) == id))
                        .Select(s => MappedHeaders(s.Key, s.Value)).ToList());
                    break;
                case "ExcelCmd_GetSingleColumnRowCnt":
                case "ExcelCmd_GetSingleColumn":
                    int col = System.Convert.ToInt32(si.CmdData) - 1;
                    int maxRow = Enumerable.Range(0, found.Value.RowCnt).LastOrDefault(r => found.Value.GetCell(r, col) != null) + 1;
                    var column = new ExcelData { SheetName = found.Key, SheetId = si.SheetId };
                    column.SetDataSize(maxRow, 1);
                    for (int r = 0; r < maxRow && si.Command.EndsWith("Column"); r++)
                    {
                        column.SetCell(r, 0, found.Value.GetCell(r, col));
                    }
                    Brain.SetExcelData(new List<ExcelData> { column });
                    break;
                case "ExcelCmd_UpdateSingleColumn":
                    // "source column;target column;row count": the target column is cleared and gets the source column.
                    string[] cols = si.CmdData.Split(';');
                    int source = int.Parse(cols[0]), dest = int.Parse(cols[1]);
                    var sheetData = found.Value;
                    var updated = new ExcelData { SheetId = sheetData.SheetId, SheetName = sheetData.SheetName };
                    updated.SetDataSize(System.Math.Max(sheetData.RowCnt, si.EData.RowCnt), System.Math.Max(sheetData.ColCnt, dest + 1));
                    for (int r = 0; r < updated.RowCnt; r++)
                    {
                        for (int c = 0; c < updated.ColCnt; c++)
                        {
                            updated.SetCell(r, c, c == dest ? (r < si.EData.RowCnt ? si.EData.GetCell(r, source) : null)
                                : r < sheetData.RowCnt && c < sheetData.ColCnt ? sheetData.GetCell(r, c) : null);
                        }
                    }
                    Sheets[found.Key] = updated;
                    break;
                case "ExcelCmd_CreateTemporalSheetIfNeeded":
                case "ExcelCmd_CreateCalculatorSheetIfNeeded":
                    if (!Sheets.Values.Any(d => d.ColCnt > 1 && System.Convert.ToString(d.GetCell(0, 0)) == si.SheetId && System.Convert.ToString(d.GetCell(0, 1)) == si.FullSheetNameInfo))
                    {
                        string name = si.GetSheetName();
                        for (int n = 2; Sheets.ContainsKey(name); n++) name = si.GetSheetName() + "(" + n + ")";
                        // The add-in writes the first four headers the command carries into A2:D2.
                        Sheets[name] = si.EData == null ? Sheet(2, si.SheetId, si.FullSheetNameInfo)
                            : Sheet(4, si.SheetId, si.FullSheetNameInfo, null, null, si.EData.GetCell(1, 0), si.EData.GetCell(1, 1), si.EData.GetCell(1, 2), si.EData.GetCell(1, 3));
                    }
                    break;
                case "ExcelCmd_FillTemporalSheetWithData":
                case "ExcelCmd_FillCalculatorSheetWithData":
                    string kind = si.Command.Contains("Temporal") ? "Temporal Cost Object" : "Calculator";
                    string key = Sheets.First(d => d.Value.ColCnt > 1 && System.Convert.ToString(d.Value.GetCell(0, 0)) == kind && System.Convert.ToString(d.Value.GetCell(0, 1)) == si.CmdData).Key;
                    Sheets[key] = si.EData;
                    break;
                case "ExcelCmd_ReplaceOrAppendColumnByHeader":
                    Sheets[found.Key] = ReplaceOrAppend(found.Value, si.EData, int.TryParse(si.CmdData, out int headerRow) ? headerRow : 1);
                    break;
                case "ExcelCmd_GetAllSheetInfo":
                    Brain.SetExcelData(Sheets.Select(s => new ExcelData { SheetName = s.Key, SheetId = System.Convert.ToString(s.Value.GetCell(0, 0)) }).ToList());
                    break;
                case "ExcelCmd_GetListOfExistingSheets":
                    Brain.SetExcelData(new List<ExcelData> { new ExcelData { SheetName = string.Join("~!~", Sheets.Keys) } });
                    break;
                case "ExcelCmd_GetCurrentlySelectedSheet":
                    Brain.SetExcelData(new List<ExcelData> { new ExcelData { SheetName = Selected } });
                    break;
                case "ExcelCmd_SetSelectedSheet":
                    Selected = si.GetSheetName();
                    break;
                case "ExcelCmd_SelectSheetNameBySheetId":
                case "ExcelCmd_ActivateSheetBySheetId":
                    Selected = found.Key ?? Selected;
                    break;
                case "ExcelCmd_ValidateSheetIDs":
                case "ExcelCmd_ValidatePbsID":
                    Brain.SetAreSheetIDsValid(true);
                    break;
                case "ExcelCmd_GetDecimalSeparator":
                    Brain.SetDecimalSeparator(".");
                    break;
                default:
                    if (si.EData != null && si.SheetId != null && (si.Command.Contains("Fill") || si.Command.Contains("Reformat")))
                    {
                        si.EData.SetCell(0, 0, si.SheetId);
                        Sheets[found.Key ?? si.GetSheetName()] = si.EData;
                    }
                    break;
            }
        }
    }

    /// <summary>The add-in's selection and calibration forms, not shown: they keep what the view models set.</summary>
    public class SelectionForm : ISelInputsMetricsForm, ICailbSetup, ISelTemporals, ISelCalculator, IinputMetricSelectionForm
    {
        public List<CatalogDef> ToBeSelected, Selected;
        public List<string> CostObjects, Inputs, Metrics;
        public void SetCostObjectList(List<string> coList) => CostObjects = coList;
        public void SetInputList(List<string> inputList) => Inputs = inputList;
        public void SetMetricList(List<string> metricList) => Metrics = metricList;
        public void SetSelectedElementsDataGrid(System.Data.DataTable dt) { }
        public void SetSelectedTemporalInputsDataGrid(System.Data.DataTable dt) { }
        public void SetToBeSelectedTree(List<CatalogDef> data) => ToBeSelected = data;
        public void SetSelectedTree(List<CatalogDef> data) => Selected = data;
        public void SetCalibInputAList(List<string> inputList) { }
        public void SetCalibInputBList(List<string> inputList) { }
        public void SetCalibMetricList(List<string> metricList) { }
        public void SetCalibCOListA(List<string> coList) { }
        public void SetCalibCOListB(List<string> coList) { }
        public void SetCalibCOListM(List<string> coList) { }
        public void SetCalibInputA(string val) { }
        public void SetCalibInputB(string val) { }
        public void SetCalibMetric(string val) { }
        public void SetCalibCO_A(string val) { }
        public void SetCalibCO_B(string val) { }
        public void SetCalibCO_Metric(string val) { }
        public void SetCalibTolerance(double inTol) { }
        public void SetCalibMaxTries(int maxTries) { }
        public void SetDoubleCalibClicked(bool ckbxClicked) { }
        public void SetApplyCalibrations(bool ckbxClicked) { }
        public void SetEnablingOfTargetCOInput(bool enabled) { }
        public System.Data.DataTable Grid;
        public void SetGridData(System.Data.DataTable dt) => Grid = dt;
        public void CloseDialog() { }
        public void SelectGridColumn(int col) { }
        public object[,] GetTreeData(string path) => new object[0, 0];
        public void SetTreeInfo(List<CatalogDef> data) { }
        public void SetVMIgnoreColumnDisplayIndex(bool ignore) { }
        public void SetEmptyImpMetListMsgFlag(bool show) { }
        public void DisplayDupWarning() { }
        public void DisableGrid(bool isDisabled) { }
        public void SetIncludeAllInputs(bool includeAllInputs) { }
        public void SetUpdateOutputsOnlyOnCalculate(bool updateOutsOnly) { }
        public void SetUpdateOutputsOnlyOnOpen(bool updateOutsOnly) { }
        public void SetGenNamedRanges(bool GenNamedRanges) { }
        public void SetSortAlpha(bool sortAlpha) { }
        public void SetCloseInitiated(bool closeStarted) { }
        public void SetUnitWithMetricHeader(bool inUnitWithMetricHeader) { }
        public void SetUnitWithMetricValue(bool inUnitWithMetricValue) { }
        public void SetAutoFormatColumns(bool autoFormatColumns) { }
    }
}
