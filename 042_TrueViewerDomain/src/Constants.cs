/*
 * Holds the string constants shared across the program: sheet names, column headers, command
 * names, file names and registry paths. It also holds a small tree model, built from a flat list
 * of DirFileElement records, for showing folders and files. DirFileRoot.FillData makes one
 * DirFileNode per distinct Path. It then hands each node the same full list, and the node picks
 * out the named files in its own path as DirFileLeaf children. Nodes are created and filled only
 * inside the root's FillData, so that call must happen before GetChildren is read on the root or
 * any node.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace TrueViewerDomain
{
    /// <summary>
    /// Several pairs hold identical text, so either constant matches the same input:
    /// SheetIdCostObject and FindingsSheetName are both "Cost Objects", ClosePipeCommand and
    /// CmdClose are both "CLOSE", and CmdSuccess/Result_Success and CmdError/Result_Error share
    /// their text.
    /// </summary>
    public class Constants
    {
        public const string ProjectTag = "Project";
        public const string ProjectNameTag = "CustomName";

        public const string ProductVersionAttributeName = "ProductVersionNum";
        public const string SheetIdCostObject = "Cost Objects";
        public const string SheetIdProjectProperties = "Project Properties";
        public const string SheetIdWorksheetSets = "Worksheet Sets";
        public const string SheetIdEscalations = "Escalations";
        public const string SheetIdScheduleData = "Schedule Data";
        public const string SheetIdRiskData = "Risk Data";
        public const string SheetIdPivotTable = "Pivot Table Data";
        public const string SheetIdAttributes = "Attributes";
        public const string SheetIdNotes = "Notes";
        public const string SheetIdTemporalCO = "Temporal Cost Object";
        public const string PBSSheetName = "PBS";
        public const string FindingsSheetName = "Cost Objects";
        public const string Delimiter = "~!~";
        public const string NotApplicable = "NA";
        public const string inputFileName = "InputList.txt";
        public const string metricFileName = "MetricList.txt";
        public const string preferenceFile = "TPExcelSolPrefs.txt";
        public const string RegPRICESubKey = @"Software\PRICE Systems";
        /// <summary>
        /// Same key as RegPRICESubKey but under the Wow6432Node branch, where 32-bit registry
        /// entries appear on 64-bit Windows.
        /// </summary>
        public const string RegPRICESubKeyWow = @"Software\Wow6432Node\PRICE Systems";
        public const string RegTPInstallDirKeyName = @"InstallDir";
        public const string LogFile = "TruePlanningXLLog.txt";
        public const string ClosePipeCommand = "CLOSE";
        public const string AboutMsg = "TruePlanningXL Version: ";
        public const string InputMetricSelectionBlank = "Blank";
        public const string InputMetricSelectionAddInpMet = "Add Input or Metric";
        public const string CatalogHeader = "Catalog";
        public const string CostObjectHeader = "Cost Object";
        public const string SelectionFileListFile = "selectionListDatafixed.json";
        public const string RegPathToAddin = @"SOFTWARE\Microsoft\Office\Excel\Addins\TruePlanningXLAddin";
        public const string RegKeyIdToAddin = "Manifest";
        //Columns for Cost Objects and Worksheet Sets worksheets
        public const string Order = "Order";
        public const string Level = "Level";
        public const string CostObjectName = "Name";
        public const string CostObjectDefName = "Cost Object Type";
        public const string MetricId = "Metric";
        public const string UnitValue = "Unit";

        //Calibration Columns
        public const string CalibrationId = "Calibration";
        public const string CalibrationTarget = "Calibration Target";
        public const string CalibrationInputA = "Calibration Input A";
        public const string CalibrationInputB = "Calibration Input B";
        public const string CalibrationTolerance = "Calibration Tolerance";
        public const string CalibrationMaxTries = "Calibration Max Tries";
        public const string CalibrationResults = "Calibration Results";
        public const string CalibrationComplete = "Calibration Complete";
        public const string CalibrationNotRun = "Calibration Not Run";
        public const string CalibrationSuccess = "OK";
        public const string CalibrationFail = "Failed";
        public const string CalibrationStarted = "Calibration Started";
        //Command Names
        public const string ExcelCmd_ReformatSheetWithHeaders = "ExcelCmd_ReformatSheetWithHeaders";
        public const string ExcelCmd_ReformatSheetWithHeadersBySheetName = "ExcelCmd_ReformatSheetWithHeadersBySheetName";
        public const string ExcelCmd_FillSheetFromTPData = "ExcelCmd_FillSheetFromTPData";
        public const string ExcelCmd_DumpDataToFile = "ExcelCmd_DumpDataToFile";
        public const string ExcelCmd_GetDataFromSheet = "ExcelCmd_GetDataFromSheet";
        public const string ExcelCmd_GetTPFileName = "ExcelCmd_GetTPFileName";
        public const string ExcelCmd_GetDataFromSheetNoHeaders = "ExcelCmd_GetDataFromSheetNoHeaders";
        public const string ExcelCmd_GetHeadersFromSheet = "ExcelCmd_GetHeadersFromSheet";
        public const string ExcelCmd_UpdateSingleColumn = "ExcelCmd_UpdateSingleColumn";
        public const string ExcelCmd_GetSingleColumn = "ExcelCmd_GetSingleColumn";
        public const string ExcelCmd_GetSingleColumnRowCnt = "ExcelCmd_GetSingleColumnRowCnt";
        public const string ExcelCmd_AppendColumns = "ExcelCmd_AppendColumns";
        public const string ExcelCmd_ReplaceOrAppendColumnByHeader = "ExcelCmd_ReplaceOrAppendColumnByHeader";
        public const string ExcelCmd_CheckForSheet = "ExcelCmd_CheckForSheet";
        /// <summary>
        /// The string value is "ExcelCmd_GetHeadersFromAllSheets", without the "WithId" suffix of
        /// the constant's name, so anything matching on the text must use that shorter form.
        /// </summary>
        public const string ExcelCmd_GetHeadersFromAllSheetsWithId = "ExcelCmd_GetHeadersFromAllSheets";
        public const string ExcelCmd_GetAllSheetInfo = "ExcelCmd_GetAllSheetInfo";
        public const string ExcelCmd_SetExcelScreenUpdating = "ExcelCmd_SetExcelScreenUpdating";
        //end command names
        //Other constants
        public const string UnitsStr = ".Unit";
        public const string InputTemporalDecoration = " - Temporal";

        public const string InputTypeTemporal = "Temporal";
        public const string InputTypeInput = "Input";
        public const string InputTypeMetric = "Metric";
        //End other constants
        /*****************************************/
        /* TPMidApp Command Strings              */
        /*****************************************/
        public const string CmdGetInputData = "GetInputData";                    // Command to transfer input data to XL ( syntax: GetInputData,<FileName> )
        public const string CmdGetAllInputHeaders = "GetAllInputHeaders";
        public const string CmdGetAllMetricHeaders = "GetAllMetricHeaders";
        public const string CmdGetInputSubset = "GetInputSubset";                // Command to transfer input data to XL as a subset of CO or CO Instance ( syntax: GetData,<CostObjectName,and/or OrderInPBS>,FileName )
        public const string CmdGetMetricData = "GetMetricData";                  // Command to transfer metric data to XL  ( syntax: GetMetricData,<FileName> )
        public const string CmdGetMetricSubset = "GetMetricSubset";              // Command to transfer metric data to XL as a subset of CO or CO Instance ( syntax: GetData,<CostObjectName,and/or OrderInPBS>,FileName )
        public const string CmdGetWorksheetSetData = "CmdGetWorksheetSetData";   // Command to transfer worksheet set data from XL ( syntax: GetWorksheetSetData,<Row Index>,<FileName> )
        public const string CmdGetAttributeData = "CmdGetAttributeData";         // Command to transfer attributes data to XL ( syntax: GetAttributeData,<Attribute Name>,<Thing Name>,<Thing Index>,<FileName> )
        public const string CmdUpdateProject = "UpdateProject";                  // Command to feed XL data to Update TruePlanning project file ( syntax: UpdateProject,<TruePlanning Project File Name> )
        public const string CmdUpdateWorksheetSetData = "CmdUpdateWorksheetSetData"; // Command to send worksheet set data to XL ( syntax: UpdateWorksheetSetData,<Calibration Row>,<FileName> )
        public const string CmdUpdateAttributeData = "CmdUpdateAttributeData";   // Command to update attributes from XL  ( syntax: UpdateAttributeData,<Attribute Name>,<Thing Name>,<Thing Index>,<FileName> )
        public const string CmdOpenProject = "OpenProject";                      // Command to open external TruePlanning project file ( syntax: OpenProject,<TruePlanning Project File Name> )
        public const string CmdSaveProject = "SaveProject";                      // Command to save external TruePlanning project file ( syntax: SaveProject )
        public const string CmdCalculateProject = "CalculateProject";            // Command to calculate external TruePlanning project ( syntax: CalculateProject )
        public const string CmdNoCommand = "NoCommand";                          // Command when nothing is passed from XL
        public const string CmdSuccess = "Success";                              // Command when everything ran successfully
        public const string CmdError = "Error";                                  // Command when there is an error
        public const string CmdClose = "CLOSE";                                  // Close the pipe and shutdown the MidApp
        public const string Result_Success = "Success";
        public const string Result_Error = "Error";
        public const string LogPath = "TPMidApp.log";
        //Constants - file stats
        public const string FileStatVersionHeader = "Version";
        public const string FileStatExtensionHeader = "Extension";
        public const string FileStatCountHeader = "Count";
        public const string FileStatAllHeader = "All";

        /// <summary>
        /// Both extensions include the leading dot, the form DirFileElement.GetFullPath expects
        /// because it appends Extension directly after the file name.
        /// </summary>
        public const string TPProjectExtension = ".tpprj";
        public const string TPTemplateExtesnion = ".tpprt";

        // We need to build the registry path from the TP version string
        public const string TP_Version = "TruePlanning_16_4";
        /// <summary>
        /// Constant concatenation is resolved at compile time, giving "Software\PRICE
        /// Systems\TruePlanning_16_4"; editing TP_Version changes this path too.
        /// </summary>
        public const string RegPath = @"Software\PRICE Systems\" + TP_Version;
        public const string RegKey = "AppDataPath";
        public const string TE_DirName = "TE";
        public const string TE_DBName = "TEBucket";
        public const string RegInstalKey = "InstallDir";
        public const string TruePlannerFileName = "TruePlanner.exe";
    }

    /// <summary>
    /// Top of the tree; its children are keyed by directory path, so each path appears once and
    /// they come back in key order.
    /// </summary>
    public class DirFileRoot : DirFileBase
    {
        /// <summary>
        /// Null until FillData runs; the key is the node's path, as returned by
        /// DirFileNode.GetName.
        /// </summary>
        private SortedDictionary<string, DirFileBase> _children;

        public DirFileRoot(DirFileElement inEle) : base(inEle)
        {
        }

        /// <summary>
        /// Builds a new list from the dictionary values in sorted key order, so callers cannot
        /// alter the root's collection; it needs FillData to have run, because before that
        /// _children is null.
        /// </summary>
        public override List<DirFileBase> GetChildren()
        {
            return _children.Values.ToList();
        }

        public override string GetName()
        {
            // A fixed label; unlike nodes and leaves, the root's name does not come from its
            // element.
            return "Directories";
        }

        public override string GetImageName()
        {
            return @"Images\Folder.png";
        }

        /// <summary>
        /// Every element is visited, but only the first element with a given path creates a node;
        /// that node then collects the files for the path itself.
        /// </summary>
        public override void FillData(List<DirFileElement> data)
        {
            // The dictionary is created only once, so a second call adds nodes for new paths and
            // leaves existing nodes and their children as they were.
            if (_children == null)
            {
                _children = new SortedDictionary<string, DirFileBase>();
            }

            foreach (var e in data)
            {
                // The uppercase comparison skips "root", "Root", etc.; a null FileName is not
                // skipped, so a folder-only record still yields a node for its path.
                if (e.FileName != null && e.FileName.ToUpper() == "ROOT")
                {
                    continue;
                }

                // For example, records ("C:\A","x"), ("C:\A","y") and ("C:\B","z") give two nodes,
                // C:\A and C:\B; the second C:\A record finds its key already present.
                if (!_children.Keys.Contains(e.Path))
                {
                    var node = new DirFileNode(e);
                    // The node is handed the whole list, not a subset; each node scans all n
                    // records, so building the tree takes about n×n comparisons.
                    node.FillData(data);
                    // The key comes from GetName, which returns Path, the same value tested above,
                    // so the lookup and the insert agree.
                    _children.Add(node.GetName(), node as DirFileBase);
                }
            }
        }
    }

    /************************************************/
    /* Base class for objects used in treeview.     */
    /************************************************/
    public abstract class DirFileBase
    {
        /// <summary>
        /// The record this tree item shows; the subclasses read its Path or FileName for their
        /// names.
        /// </summary>
        protected DirFileElement myEle;

        public abstract List<DirFileBase> GetChildren();
        public abstract string GetName();
        public abstract string GetImageName();

        /// <summary>
        /// The reference is stored without checking it; leaves and nodes read it later in GetName,
        /// so a null element fails there.
        /// </summary>
        public DirFileBase(DirFileElement inEle)
        {
            myEle = inEle;
        }

        /// <summary>
        /// Builds this item's children from the full flat list; each subclass decides which records
        /// belong to it.
        /// </summary>
        public abstract void FillData(List<DirFileElement> data);
    }
    /*************************************************/
    /* Holder for file and folder information.       */
    /* File names, versions, extensions, etc          */   
    /*************************************************/

    public class DirFileElement
    {
        /// <summary>
        /// All four properties are set only in the constructor; only the contents of the highlight
        /// list change afterwards.
        /// </summary>
        public string Path { get; private set; }
        public string FileName { get; private set; }
        public string Extension { get; private set; }
        public string Version { get; private set; }
        /// <summary>
        /// A list of distinct row numbers in the order they were added.
        /// </summary>
        public List<int> rowsToHighlight { get; private set; }

        public DirFileElement(string inPath, string inFileName, string inExt, string inVer)
        {
            Path = inPath;
            FileName = inFileName;
            Extension = inExt;
            Version = inVer;
            rowsToHighlight = new List<int>();
        }

        /// <summary>
        /// The Contains check keeps duplicates out; it is a linear scan, so each add costs time in
        /// proportion to the rows already stored.
        /// </summary>
        public void AddRowToHighlight(int row)
        {
            if (!rowsToHighlight.Contains(row))
            {
                rowsToHighlight.Add(row);
            }
        }

        public void ClearRowsToHighlight()
        {
            rowsToHighlight.Clear();
        }

        public string GetFullPath()
        {
            // Path.Combine puts a separator between folder and name, then Extension is appended as
            // is, e.g. ("C:\Proj","Plan",".tpprj") gives "C:\Proj\Plan.tpprj"; a null Path or
            // FileName makes Path.Combine throw.
            var path = System.IO.Path.Combine(Path, FileName) + Extension;

            return path;
        }

    }
    /**********************************************/
    /* Tree leaf.  Represents a file.             */
    /**********************************************/
    public class DirFileLeaf : DirFileBase
    {
        /// <summary>
        /// A leaf has no children; its name is the file name without path or extension.
        /// </summary>
        public DirFileLeaf(DirFileElement inEle) : base(inEle)
        {
        }

        public override List<DirFileBase> GetChildren()
        {
            // Returns a fresh empty list on each call, so callers can walk the tree without
            // special-casing leaves.
            return new List<DirFileBase>();
        }

        public override string GetName()
        {
            return myEle.FileName;
        }

        public override string GetImageName()
        {
            return @"Images\Software Component_Small.png";
        }

        /// <summary>
        /// Intentionally empty, because a file has nothing below it in the tree.
        /// </summary>
        public override void FillData(List<DirFileElement> data)
        {
            
        }
    }

    /*****************************************/
    /* Tree node.  Represents a directory.   */
    /* Contains further tree leaves or nodes */
    /*****************************************/
    public class DirFileNode : DirFileBase
    {
        /// <summary>
        /// Null until FillData runs; holds only leaves, with no duplicate file names.
        /// </summary>
        private List<DirFileBase> _children;

        public DirFileNode(DirFileElement inEle) : base(inEle)
        {
        }

        public override List<DirFileBase> GetChildren()
        {
            // Returns the internal list itself, not a copy; it is null if FillData has not run.
            return _children;
        }

        public override string GetName()
        {
            // The node is named by its full Path string, not just the last folder segment.
            return myEle.Path;
        }

        public override string GetImageName()
        {
            return @"Images\Folder.png";
        }

        /// <summary>
        /// A repeated call reuses the existing list, and the name check below stops it from adding
        /// the same leaves again.
        /// </summary>
        public override void FillData(List<DirFileElement> data)
        {
            if (_children == null)
            {
                _children = new List<DirFileBase>();
            }

            foreach (var e in data)
            {
                // Path match is exact and case-sensitive; records with a null or empty FileName
                // describe the folder itself and produce no leaf. Unlike the root, this filter
                // does not skip "ROOT", so such a file in a matched path becomes a leaf.
                if (e.Path == myEle.Path && !string.IsNullOrEmpty(e.FileName))
                {
                    // Deduplicates by file name only, so ("C:\A","x",".tpprj") and
                    // ("C:\A","x",".tpprt") yield one leaf, built from whichever record comes
                    // first.
                    if (_children.Where(z => z.GetName() == e.FileName).Count() == 0)
                    {
                        _children.Add(new DirFileLeaf(e));
                    }
                }
            }
        }
    }

}
