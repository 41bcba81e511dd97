/*
 * Lets the user pick a project through an import wizard, choose its data items in a second dialog,
 * and turn the selected rows into the plug-in's input and output variables. The constructor
 * snapshots the settings, and the Shown handler opens the wizard at once when no login or project
 * is stored. The wizard leads to the variables dialog, which feeds ResetVariables. ResetVariables
 * builds each variable from a table row and merges the new variables with the host's current list
 * so that existing order and names carry over. Apply and OK merge the grid's edits back into the
 * settings and push them to the host, while Cancel can restore the snapshot. `_programmatic` and
 * `_hasChanged` are shared by every step to keep grid events from marking the form dirty during
 * code-driven updates and to enable Apply.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Melnoro.PlugIn;
using Melnoro.PlugIn.Forms;
using TruePlanningApi_16_4;
using DataSet = System.Data.DataSet;

namespace TruePlannerPlugIn
{
    public partial class LANVEMEXPlugInForm : LANVEMEXBaseForm
    {
        /// <summary>
        /// Owner of the settings and host that every step below reads and writes.
        /// </summary>
        LANVEMEXPlugIn _plugIn;
        /// <summary>
        /// True once the user accepts the variables dialog or edits the grid; it is the only thing
        /// that enables Apply, and a successful or failed apply resets it.
        /// </summary>
        bool _hasChanged;
        /// <summary>
        /// While true, varsCtl events are ignored, so filling or rebuilding the grid from code does
        /// not count as a user change.
        /// </summary>
        bool _programmatic;

        private TruePlanner _truePlanner;
        /// <summary>
        /// Cached data-item table set, built on first need and dropped to null when the wizard
        /// switches to a different project so it is rebuilt for the new one.
        /// </summary>
        private DataSet _dataSet;
        private GridOptions _gridOptions;

        /// <summary>
        /// Snapshot taken before the form is built; Cancel compares against it and may restore it.
        /// </summary>
        private LANVEMEXPlugInSettings _originalLANVEMEXPlugInSettings;

        private Globals.VariableStructure preSelectedVariableStructure;

        public LANVEMEXPlugInForm(LANVEMEXPlugIn plugIn)
        {
            // Set before the grid is filled so the VarInfo events raised by assigning varsCtl.vars
            // do not flag the form as changed.
            _programmatic = true;

            _plugIn = plugIn;
            _host = _plugIn.host;

            _truePlanner = new TruePlanner();
            _dataSet = null;
            // Created once and reused for building the data set and for reading column names in
            // ConstructLANVEMEXVarInfo.
            _gridOptions = _truePlanner.Application.NewGridOptions("CProjectElementDataItemEngine");

            //Save a copy of the LANVEMEXPlugInSettings
            SaveOriginalLANVEMEXPlugInSettings();

            InitializeComponent();

            varsCtl.componentName = "TruePlanner";
            // The grid receives the settings list itself, not a copy, so clearing one in
            // ResetVariables also clears what the grid shows.
            varsCtl.vars = _plugIn.settings.LANVEMEXVarInfoList;

            _programmatic = false;
            _hasChanged = false;
            _enableCtrls();
        }

        private void LANVEMEXPlugInForm_Shown(object sender, EventArgs e)
        {
            EnableDisableControls();

            LANVEMEXPlugInSettings settings = _plugIn.settings;
            Login login = settings.Login;
            ProjectRecord projectRecord = settings.ProjectRecord;
            textBoxProject.Text = projectRecord.ProjectName;
            // Keeps the settings' variable structure as it stood when the form appeared.
            preSelectedVariableStructure = settings.VariableStructure;

            // With no connection, user, password or project stored, there is nothing to edit yet,
            // so the wizard opens straight away at its first step.
            if (isBlank(login.ConnectionName) && isBlank(login.UserName) && isBlank(login.Password) && isBlank(projectRecord.ProjectName))
            {
                _importVars(Step.SOURCE);
            }
        }

        private void SaveOriginalLANVEMEXPlugInSettings()
        {
            if (_plugIn == null) { return; }
            // Copy is kept separately so that later edits to the live settings cannot change it.
            _originalLANVEMEXPlugInSettings = _plugIn.settings.Copy();
        }

        private void _doApply()
        {
            _programmatic = true;

            // Merges the grid's current variables, with any renamed or deleted ones, into the
            // settings list before it is handed to the host.
            UpdateLANVEMEXVarInfoList();
            try
            {
                _plugIn.host.vars = _plugIn.settings.LANVEMEXVarInfoList;
                _plugIn.host.updateVars();
            }
            catch (Exception e)
            {
                // A host failure is only reported; the flags below are still reset, so Apply turns
                // off even though the host update did not complete.
                MessageBox.Show(e.Message);
            }
            _hasChanged = false;
            _programmatic = false;
            _enableCtrls();
        }

        private void _enableCtrls()
        {
            applyButton.Enabled = _hasChanged;
        }

        private void applyButton_Click(object sender, EventArgs e)
        {
            _doApply();
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            try
            {
                _doApply();
                // Close is reached even when the host rejects the update, because _doApply catches
                // that itself; the catch here sees only errors thrown while merging the list.
                Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        private void cancelButton_Click(object sender, EventArgs e)
        {
            if (_originalLANVEMEXPlugInSettings == null)
            {
                // No snapshot was taken, so the settings are cleared entirely.
                _plugIn.settings.Clear();
            }
            else
            {
                // The snapshot is restored only when the project identity (name or owner) differs
                // from the original; other edits stay in the live settings.
                if (_plugIn.settings.ProjectRecord.ProjectName != _originalLANVEMEXPlugInSettings.ProjectRecord.ProjectName
                    || _plugIn.settings.ProjectRecord.Owner != _originalLANVEMEXPlugInSettings.ProjectRecord.Owner)
                {
                    _plugIn.settings = _originalLANVEMEXPlugInSettings.Copy();
                }
            }
            Close();
        }

        private bool isBlank(string str)
        {
            // Null or whitespace-only strings count as blank; "  " gives true, " a " gives false.
            if (str == null) { return true; }
            if (str.Trim().Length == 0) { return true; }
            return false;
        }

        #region Import Variables Logic

        private void _importVars(Step initalStep)
        {
            try
            {
                ImportWizardForm iwForm = new ImportWizardForm(_plugIn.settings, _truePlanner, initalStep);
                if (iwForm.ShowDialog() == DialogResult.OK)
                {
                    if (ShouldClearVariables(iwForm.ProjectRecord, iwForm.Login))
                    {
                        // Dropping the cached data set forces ShowPBSVariablesForm to rebuild it
                        // for the newly chosen project.
                        _dataSet = null;
                        _plugIn.settings.LANVEMEXVarInfoList.Clear();
                    }

                    // Show the selected project file name in the textbox
                    textBoxProject.Text = iwForm.ProjectRecord.ProjectName;

                    // Values are copied into the existing Login and ProjectRecord objects, so
                    // other holders of those references see the update.
                    _plugIn.settings.Login.Copy(iwForm.Login);
                    _plugIn.settings.ProjectRecord.Copy(iwForm.ProjectRecord);
                    ShowPBSVariablesForm();
                }
                else
                {
                    EnableDisableControls();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            finally
            {
                // Resets the wait cursor that ResetVariables may have left on.
                Cursor.Current = Cursors.Default;
            }
        }

        private void EnableDisableControls()
        {
            // The grid is disabled while there are no variables to show.
            if (_plugIn.settings.LANVEMEXVarInfoList.Count == 0)
            {
                varsCtl.Enabled = false;
            }
            else
            {
                varsCtl.Enabled = true;
            }

            // Edit Variables needs a stored login or project; it is disabled only when both are
            // blank.
            if (_plugIn.settings.Login.IsBlank() && _plugIn.settings.ProjectRecord.IsBlank())
            {

                editVariablesButton.Enabled = false;
            }
            else
            {
                editVariablesButton.Enabled = true;
            }
        }

        private void ShowPBSVariablesForm()
        {
            if (null == _dataSet)
            {
                // Built lazily and then reused, so reopening the dialog keeps unaccepted choices
                // from the cached table until the project changes.
                _dataSet = Globals.GetAdjustedDataSet(_truePlanner, _host.vars, _plugIn.settings, _gridOptions, _host);
            }
            PBSVariablesForm pbsForm = new PBSVariablesForm(_host, _plugIn.settings, _dataSet);
            if (pbsForm.ShowDialog() == DialogResult.OK)
            {
                // Only the cost-object properties table is kept from the dialog; a copy is stored
                // so later dialog edits cannot reach the settings.
                _plugIn.settings.CoProperties.CoPropertiesTable = Globals.GetDataTableByName(pbsForm.DataSet, Globals.COPropertiesTableName).Copy();
                _hasChanged = true;
                _enableCtrls();
                ResetVariables();
            }
            else
            {
                // On cancel the cost-object properties table in the cache is swapped for a fresh
                // copy of the settings' table, so the next dialog starts from the last accepted
                // values.
                DataTable changedDataTable = Globals.GetDataTableByName(_dataSet, Globals.COPropertiesTableName);
                if (changedDataTable != null)
                {
                    _dataSet.Tables.Remove(changedDataTable);
                    _dataSet.Tables.Add(_plugIn.settings.CoProperties.CoPropertiesTable.Copy());
                }
            }
            EnableDisableControls();
        }

        private void ResetVariables()
        {
            Cursor.Current = Cursors.WaitCursor;
            // The data set can only be built once a project is chosen; with none chosen the method
            // returns before the variable lists are touched.
            if (null == _dataSet && !_plugIn.settings.ProjectRecord.IsBlank())
            {
                _dataSet = Globals.GetAdjustedDataSet(_truePlanner, _host.vars, _plugIn.settings, _gridOptions, _host);
            }
            if (null == _dataSet)
            {
                return;
            }

            // Split into inputs and outputs so each side keeps its own existing order when merged
            // below.
            Tuple<List<LANVEMEXVarInfo>, List<LANVEMEXVarInfo>> splitInputOutputRecords = SplitInputOutputVarLists(_host.vars);
            List<LANVEMEXVarInfo> inputLANVEMEXVarInfoLANVEMEXList = splitInputOutputRecords.Item1;
            List<LANVEMEXVarInfo> outputLANVEMEXVarInfoLANVEMEXList = splitInputOutputRecords.Item2;

            // Both lists are cleared before being refilled.
            varsCtl.vars.Clear();
            _plugIn.settings.LANVEMEXVarInfoList.Clear();

            // The first table holds one row per data item, with selection and IO type columns.
            DataTable table = _dataSet.Tables[0];

            // IOType 0 and 2 both become inputs, matching the INPUT/ATTRIBUTE branch in
            // ConstructLANVEMEXVarInfo; 1 becomes an output.
            DataRow[] selectedInputRows = table.Select("IsSelected = 1 and ( IOType = 0 or IOType = 2 )");
            DataRow[] selectedOutputRows = table.Select("IsSelected = 1 and IOType = 1");
            Dictionary<string, LANVEMEXVarInfo> inputLANVEMEXVarInfoDict = CreateLANVEMEXVarInfoDict(selectedInputRows);
            Dictionary<string, LANVEMEXVarInfo> outputLANVEMEXVarInfoDict = CreateLANVEMEXVarInfoDict(selectedOutputRows);
            // Passing true copies each existing variable's name onto its rebuilt counterpart, so
            // names the user changed survive a rebuild.
            List<LANVEMEXVarInfo> newInputLANVEMEXVarInfoList = CreateLANVEMEXVarList(inputLANVEMEXVarInfoDict, inputLANVEMEXVarInfoLANVEMEXList, true);
            List<LANVEMEXVarInfo> newOutputLANVEMEXVarInfoList = CreateLANVEMEXVarList(outputLANVEMEXVarInfoDict, outputLANVEMEXVarInfoLANVEMEXList, true);

            // Add output list first, followed by input list
            _plugIn.settings.LANVEMEXVarInfoList.AddRange(newOutputLANVEMEXVarInfoList);
            _plugIn.settings.LANVEMEXVarInfoList.AddRange(newInputLANVEMEXVarInfoList);

            varsCtl.vars = _plugIn.settings.LANVEMEXVarInfoList;

            Cursor.Current = Cursors.Default;
        }

        private Tuple<List<LANVEMEXVarInfo>, List<LANVEMEXVarInfo>> SplitInputOutputVarLists(List<LANVEMEXVarInfo> inputOutputLists)
        {
            List<LANVEMEXVarInfo> varInfoInputList = new List<LANVEMEXVarInfo>();
            List<LANVEMEXVarInfo> varInfoOutputList = new List<LANVEMEXVarInfo>();

            // Reads the host's variable list, skipping group entries; anything not marked input is
            // treated as output.
            foreach (LANVEMEXVarInfo varInfo in _host.vars)
            {
                if (varInfo.isGroup) { continue; }
                if (varInfo.isInput)
                {
                    varInfoInputList.Add(varInfo);
                    continue;
                }
                varInfoOutputList.Add(varInfo);
            }
            return Tuple.Create(varInfoInputList, varInfoOutputList);
        }

        private Dictionary<string, LANVEMEXVarInfo> CreateLANVEMEXVarInfoDict(DataRow[] selectedRows)
        {
            Dictionary<string, LANVEMEXVarInfo> lanvemexVarInfoDict = new Dictionary<string, LANVEMEXVarInfo>();
            for (int i = 0; i < selectedRows.Count(); i++)
            {
                DataRow row = selectedRows[i];
                LANVEMEXVarInfo lanvemexVarInfo = ConstructLANVEMEXVarInfo(row, _gridOptions);
                if (lanvemexVarInfo != null)
                {
                    // Keyed by userData, so two selected rows giving the same userData make Add
                    // throw an ArgumentException.
                    lanvemexVarInfoDict.Add(lanvemexVarInfo.userData, lanvemexVarInfo);
                }
            }
            return lanvemexVarInfoDict;
        }

        private List<LANVEMEXVarInfo> CreateLANVEMEXVarList(Dictionary<string, LANVEMEXVarInfo> lanvemexVarInfoDict, List<LANVEMEXVarInfo> existingLANVEMEXVarInfoList, bool setName)
        {
            List<LANVEMEXVarInfo> lanvemexVarInfoList = new List<LANVEMEXVarInfo>();
            // An empty or missing dictionary yields an empty list, which removes every variable of
            // that side.
            if (lanvemexVarInfoDict == null || existingLANVEMEXVarInfoList == null || lanvemexVarInfoDict.Count == 0)
            {
                return lanvemexVarInfoList;
            }
            // Preserve order in pbsVarlist, take into account deselected vars
            List<LANVEMEXVarInfo> newInputLANVEMEXVarInfoList = new List<LANVEMEXVarInfo>();
            List<LANVEMEXVarInfo> addLANVEMEXVarInfoList = new List<LANVEMEXVarInfo>();

            // Keeps the existing order for variables still present; ones missing from the
            // dictionary were deselected and are dropped. Example: existing [B, A, X] with
            // dictionary {A, B, C} yields [B, A] here.
            foreach (LANVEMEXVarInfo existingLANVEMEXVarInfo in existingLANVEMEXVarInfoList)
            {
                if (lanvemexVarInfoDict.ContainsKey(existingLANVEMEXVarInfo.userData))
                {
                    LANVEMEXVarInfo newLANVEMEXVarInfo = lanvemexVarInfoDict[existingLANVEMEXVarInfo.userData];
                    if (setName)
                    {
                        newLANVEMEXVarInfo.name = existingLANVEMEXVarInfo.name;
                    }
                    newInputLANVEMEXVarInfoList.Add(newLANVEMEXVarInfo);
                }
            }
            // Append the remaining vars to the end of the collection.
            foreach (KeyValuePair<string, LANVEMEXVarInfo> lanvemexVarInfoItem in lanvemexVarInfoDict)
            {
                var result = newInputLANVEMEXVarInfoList.FirstOrDefault(x => x.userData == lanvemexVarInfoItem.Key);
                if (result == null)
                {
                    addLANVEMEXVarInfoList.Add(lanvemexVarInfoItem.Value);
                }
            }

            lanvemexVarInfoList.AddRange(newInputLANVEMEXVarInfoList);
            lanvemexVarInfoList.AddRange(addLANVEMEXVarInfoList);
            return lanvemexVarInfoList;
        }

        private void UpdateLANVEMEXVarInfoList()
        {
            // Gives the order the merge below keeps; the entries themselves come from the grid, so
            // grid edits win.
            Tuple<List<LANVEMEXVarInfo>, List<LANVEMEXVarInfo>> splitInputOutputRecords = SplitInputOutputVarLists(_plugIn.settings.LANVEMEXVarInfoList);
            List<LANVEMEXVarInfo> inputLANVEMEXVarInfoList = splitInputOutputRecords.Item1;
            List<LANVEMEXVarInfo> outputLANVEMEXVarInfoList = splitInputOutputRecords.Item2;

            Dictionary<string, LANVEMEXVarInfo> inputLANVEMEXVarInfoDict = new Dictionary<string, LANVEMEXVarInfo>();
            Dictionary<string, LANVEMEXVarInfo> outputLANVEMEXVarInfoDict = new Dictionary<string, LANVEMEXVarInfo>();
            foreach (LANVEMEXVarInfo varInfo in varsCtl.vars)
            {
                if (varInfo.isGroup) { continue; }
                if (varInfo.isInput)
                {
                    // Add throws on duplicate userData within one side.
                    inputLANVEMEXVarInfoDict.Add(varInfo.userData, varInfo);
                }
                else
                {
                    outputLANVEMEXVarInfoDict.Add(varInfo.userData, varInfo);
                }
            }

            // Passing false keeps the grid's names rather than overwriting them from the ordering
            // list.
            List<LANVEMEXVarInfo> newInputLANVEMEXVarInfoList = CreateLANVEMEXVarList(inputLANVEMEXVarInfoDict, inputLANVEMEXVarInfoList, false);
            List<LANVEMEXVarInfo> newOutputLANVEMEXVarInfoList = CreateLANVEMEXVarList(outputLANVEMEXVarInfoDict, outputLANVEMEXVarInfoList, false);

            _plugIn.settings.LANVEMEXVarInfoList.Clear();
            _plugIn.settings.LANVEMEXVarInfoList.AddRange(newOutputLANVEMEXVarInfoList);
            _plugIn.settings.LANVEMEXVarInfoList.AddRange(newInputLANVEMEXVarInfoList);
        }

        public LANVEMEXVarInfo ConstructLANVEMEXVarInfo(DataRow row, GridOptions gridOptions)
        {
            // Null input yields null, which CreateLANVEMEXVarInfoDict skips.
            if (row == null || gridOptions == null)
            {
                return null;
            }
            // The grid options list the columns as a semicolon-separated string, and every listed
            // column must exist in the row or the indexer throws.
            List<string> columnList = gridOptions.GetFeatureList("ColumnInfo").Split(';').ToList();

            LANVEMEXVarInfo lanvemexVarInfo = new LANVEMEXVarInfo();
            Dictionary<string, string> columnDict = new Dictionary<string, string>();
            foreach (string column in columnList)
            {
                columnDict.Add(column, row[column].ToString());
            }
            string fullPath = columnDict[Globals.DataItemViewColumns.FullPath];
            string CO_row = "";
            // Escaped dots ("\.") become underscores before splitting on real dots, so "P\.1.Sub"
            // gives tokens "P_1" and "Sub"; only the first token is used in names below.
            List<string> pathToken = fullPath.Replace("\\.", "_").Split('.').ToList();
            List<string> nameList = new List<string>();
            for (int i = 0; i < pathToken.Count; i++)
            {
                string nName = PHXMCUtil.mcName(pathToken[i]);
                nameList.Add(nName);
            }

            // Suffixing the cost-object row keeps names apart when the same item appears in
            // several rows; row 3 gives "_3".
            CO_row = "_" + row[Globals.DataItemViewColumns.CostObjectRow].ToString();

            // These columns hold integer text; Convert.ToInt32 throws FormatException on anything
            // else.
            Globals.IOType iOType = (Globals.IOType)Convert.ToInt32(columnDict[Globals.DataItemViewColumns.IOType]);
            Globals.KindType kindType = (Globals.KindType)Convert.ToInt32(columnDict[Globals.DataItemViewColumns.Kind]);
            // Attribute items are treated as inputs, matching the IOType 0 or 2 row filter in
            // ResetVariables.
            if (iOType == Globals.IOType.INPUT || iOType == Globals.IOType.ATTRIBUTE)
            {
                lanvemexVarInfo.state = LANVEMEXState.INPUT;
            }
            else if (iOType == Globals.IOType.OUTPUT)
            {
                lanvemexVarInfo.state = LANVEMEXState.OUTPUT;
            }
            lanvemexVarInfo.units = columnDict[Globals.DataItemViewColumns.Unit];
            int numberOfDecimals = Convert.ToInt32(columnDict[Globals.DataItemViewColumns.NumberOfDecimals]);
            Globals.IntrinsicType intrinsicType = (Globals.IntrinsicType)Convert.ToInt32(columnDict[Globals.DataItemViewColumns.IntrinsicType]);
            Globals.DataType dataType = (Globals.DataType)Convert.ToInt32(columnDict[Globals.DataItemViewColumns.DataType]);
            lanvemexVarInfo.type = Globals.ConvertType(intrinsicType, dataType);
            lanvemexVarInfo.format = Globals.CreateFormat(numberOfDecimals, dataType);
            lanvemexVarInfo.lowerBound = columnDict[Globals.DataItemViewColumns.Min];
            lanvemexVarInfo.upperBound = columnDict[Globals.DataItemViewColumns.Max];
            lanvemexVarInfo.defaultValue = columnDict[Globals.DataItemViewColumns.Value];
            lanvemexVarInfo.enumValues = "";
            lanvemexVarInfo.description = fullPath;

            string itemName = columnDict[Globals.DataItemViewColumns.ItemName];
            // An IOType that is neither input, attribute nor output sets no name or userData.
            if (iOType == Globals.IOType.INPUT || iOType == Globals.IOType.ATTRIBUTE)
            {
                lanvemexVarInfo.name = nameList[0] + ".Inputs." + PHXMCUtil.mcName(itemName) + CO_row;
                // userData ties the variable back to its data item, and the merge logic matches
                // variables by it; the ":Input:" marker keeps it apart from output keys for the
                // same path and item.
                lanvemexVarInfo.userData = fullPath + ":Input:" + itemName;
            }
            else if (iOType == Globals.IOType.OUTPUT)
            {
                if (kindType == Globals.KindType.METRIC)
                {
                    lanvemexVarInfo.name = nameList[0] + ".Outputs." + PHXMCUtil.mcName(itemName) + CO_row;
                    // Metric outputs use an empty marker between the colons, unlike other outputs.
                    lanvemexVarInfo.userData = fullPath + "::" + itemName;
                }
                else
                {
                    lanvemexVarInfo.name = nameList[0] + ".Outputs." + PHXMCUtil.mcName(itemName) + CO_row;
                    lanvemexVarInfo.userData = fullPath + ":Output:" + itemName;
                }
            }
            return lanvemexVarInfo;
        }

        private bool ShouldClearVariables(ProjectRecord formPR, Login formLogin)
        {
            if (formPR == null || formLogin == null)
            {
                // Missing wizard results keep the current variables.
                return false;
            }
            bool ShouldClearVariables = false;
            // Without a connection name only the project name decides; with one, a change of owner
            // also counts as a different project.
            if (formLogin.ConnectionName == "")
            {
                if (_plugIn.settings.ProjectRecord.ProjectName != formPR.ProjectName)
                {
                    ShouldClearVariables = true;
                }
            }
            else
            {
                if (_plugIn.settings.ProjectRecord.ProjectName != formPR.ProjectName ||
                      _plugIn.settings.ProjectRecord.Owner != formPR.Owner)
                {
                    ShouldClearVariables = true;
                }
            }
            return ShouldClearVariables;
        }
        #endregion
        #region Event Handlers

        private void varsCtl_VarInfoEvent(object sender, LANVEMEXVarInfoEventArgs e)
        {
            if (_programmatic) { return; }
            // Only add, change and delete actions mark the form dirty; any other action is
            // ignored.
            switch (e.action)
            {
                case LANVEMEXVarInfoAction.ADD:
                case LANVEMEXVarInfoAction.CHANGE:
                case LANVEMEXVarInfoAction.DELETE:
                    break;
                default:
                    return;
            }
            _hasChanged = true;
            _enableCtrls();
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            // Reopens the wizard at its first step even when a project is already chosen.
            _importVars(Step.SOURCE);
        }

        private void editVariablesButton_Click(object sender, EventArgs e)
        {
            // Opens the variables dialog directly with the stored project, skipping the wizard.
            ShowPBSVariablesForm();
        }
    }
    #endregion
}
