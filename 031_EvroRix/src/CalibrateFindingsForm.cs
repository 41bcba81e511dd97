/*
 * Shows a modal dialog that collects a cost object, an input column, a target metric, a tolerance
 * and an iteration count. It then runs a batch calibration through ApplicationSpace.ComApp and
 * writes the calibrated values into the workspace data table as a new or reused column named
 * input-target. The settings live in the shared ApplicationSpace.Workspace.Calibrations state: the
 * Fill methods read it to populate the combo boxes, UpdateCalibFinding writes the controls back
 * into it, and on a rerun Initialize takes a snapshot that OK and Cancel restore. ShowDialog must
 * run Initialize before the window appears, and most input changes rerun ValidateFormData to
 * enable or disable Run.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Linq;
using System.Data;
using EvroRix.Properties;
using System.Linq.Expressions;

namespace EvroRix
{
    /// <summary>
    /// Krypton-themed form whose DialogResult and ShowDialog members share their names with Form's.
    /// Code holding a CalibrateFindingsForm reference reaches these versions, while a plain Form
    /// reference reaches the base ones.
    /// </summary>
    public class CalibrateFindingsForm : Krypton.Toolkit.KryptonForm
    {
        /// <summary>
        /// Column name the caller sets through SelectedColName before ShowDialog. On a rerun,
        /// Initialize uses it as the key into ColToCalibrationContentDict, and both OK and Cancel
        /// reset it to empty so a later opening does not reuse it.
        /// </summary>
        private string m_selectedColName;
        /// <summary>
        /// Backing value for this form's DialogResult property, kept apart from Form.DialogResult.
        /// ShowDialog sets it to None before showing, so afterwards it can tell whether a button
        /// handler has already stored a result.
        /// </summary>
        private System.Windows.Forms.DialogResult m_dr;
        public delegate void CalibrateFindingsFormButtonClickedEventHandler(object sender, EventArgs e);
        /// <summary>
        /// Raised by the DialogResult setter only when the assigned value is OK; Cancel and other
        /// results never raise it.
        /// </summary>
        public event CalibrateFindingsFormButtonClickedEventHandler OnCalibrateFindingsFormButtonClicked = null;
        /// <summary>
        /// Combo item that stands for the data's Definition Name column instead of one cost object
        /// type. It is offered only when the grid has that column, and the Run handler turns it
        /// into an empty cost object name before calling the calibration API.
        /// </summary>
        private string m_useCODefColumn = "<Use Definition Name Column>";

        /// <summary>Default constructor.</summary>
        public CalibrateFindingsForm()
        {
            this.Icon = Properties.Resources.MainIcon;
            InitializeComponent();
            SetDefaultValues();
        }

        /// <summary>Gets the enabled state of the Cost Object Combo Box.</summary>
        /// <returns>Boolean</returns>
        public bool GetCostObjectListEnabled()
        {
            // These report whether each input is enabled; Initialize disables the five inputs on a
            // rerun, and ValidateFormData decides the OK button's state.
            return kryptonComboBoxCostObjectName.Enabled;
        }

        /// <summary>Gets the enabled state of the Input Name List Box.</summary>
        /// <returns>Boolean</returns>
        public bool GetInputNameListEnabled()
        {
            return kryptonComboBoxInputName.Enabled;
        }

        /// <summary>Gets the enabled state of the Target Name List Box.</summary>
        /// <returns>Boolean</returns>
        public bool GetTargetNameListEnabled()
        {
            return kryptonComboBoxTargetName.Enabled;
        }

        /// <summary>Gets the enabled state of the Tolerance TextBox.</summary>
        /// <returns>Boolean</returns>
        public bool GetToleranceTextBoxEnabled()
        {
            return textBoxTolerance.Enabled;
        }

        /// <summary>Gets the enabled state of the Iterations TextBox.</summary>
        /// <returns>Boolean</returns>
        public bool GetIterationsTextBoxEnabled()
        {
            return textBoxIterations.Enabled;
        }

        /// <summary>Gets the enabled state of the OK button.</summary>
        /// <returns>Boolean</returns>
        public bool GetOKButtonEnabled()
        {
            return kryptonButtonOK.Enabled;
        }

        /// <summary>Gets the Cost Object item selected in the Cost Object Combo Box.</summary>
        /// <returns>String</returns>
        public string GetSelectedCostObjectName()
        {
            // An empty string stands for no selection, so callers cannot tell "nothing selected"
            // from a selected item whose text is empty; the input and target getters below follow
            // the same rule.
            if (kryptonComboBoxCostObjectName.SelectedItem is null)
            {
                return "";
            }
            else
            {
                return kryptonComboBoxCostObjectName.SelectedItem.ToString();
            }
        }

        /// <summary>Gets the Input Name item selected in the Input Name Combo Box.</summary>
        /// <returns>String</returns>
        public string GetSelectedInputName()
        {
            if (kryptonComboBoxInputName.SelectedItem is null)
            {
                return "";
            }
            else
            {
                return kryptonComboBoxInputName.SelectedItem.ToString();
            }
        }

        /// <summary>Gets the Target Name item selected in the Target Name Combo box.</summary>
        /// <returns>String</returns>
        public string GetSelectedTargetName()
        {
            if (kryptonComboBoxTargetName.SelectedItem is null)
            {
                return "";
            }
            else
            {
                return kryptonComboBoxTargetName.SelectedItem.ToString();
            }
        }

        /// <summary>Gets the value in the Tolerance TextBox.</summary>
        /// <returns>String</returns>
        public string GetToleranceValueText()
        {
            return textBoxTolerance.Text;
        }

        /// <summary>Gets the value in the Iterations TextBox.</summary>
        /// <returns>String</returns>
        public string GetIterationValueText()
        {
            return textBoxIterations.Text;
        }

        /// <summary>Gets the Cost Object Combo Box.</summary>
        /// <returns>Combo box control.</returns>
        public Krypton.Toolkit.KryptonComboBox GetCostObjectComboBox()
        {
            // These accessors hand out the live controls, so a caller that changes their items or
            // selection changes what the dialog validates and runs.
            return kryptonComboBoxCostObjectName;
        }

        /// <summary>Gets the Input Name Combo Box.</summary>
        /// <returns>Combo box control.</returns>
        public Krypton.Toolkit.KryptonComboBox GetInputComboBox()
        {
            return kryptonComboBoxInputName;
        }

        /// <summary>Gets the Target Name Combo Box.</summary>
        /// <returns>Combo box control.</returns>
        public Krypton.Toolkit.KryptonComboBox GetTargetComboBox()
        {
            return kryptonComboBoxTargetName;
        }

        /// <summary>
        /// Property to get the Dialog Result.
        /// </summary>
        public System.Windows.Forms.DialogResult DialogResult
        {
            get
            {
                return m_dr;
            }
            // Only this form assigns the result. Assigning OK raises
            // OnCalibrateFindingsFormButtonClicked after the value is stored, so handlers that
            // read DialogResult see OK. Because this member replaces Form.DialogResult by name,
            // assigning it does not close the window; the button handlers call Close themselves.
            private set
            {
                m_dr = value;
                if (OnCalibrateFindingsFormButtonClicked is not null && m_dr == System.Windows.Forms.DialogResult.OK)
                {
                    OnCalibrateFindingsFormButtonClicked(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Property used to store the Selected Column name.
        /// </summary>
        public string SelectedColName
        {
            get
            {
                return m_selectedColName;
            }
            set
            {
                m_selectedColName = value;
            }
        }

        /// <summary>
        /// The calibration writes its results into EvroRixDBDataTable, so ValidateFormData keeps
        /// Run disabled while that table is null, and FillMetricsComboBoxControl uses the same
        /// check for its rerun fallback.
        /// </summary>
        private bool DataSourceAvailable()
        {
            if (ApplicationSpace.Workspace.EvroRixDBDataTable is null)
            { 
                return false;
            }
            return true;
        }

        /// <summary>Opens Calibrate Findings windows.</summary>
        public void ShowDialog()
        {
            // Initialize fills the controls from the shared calibration settings first, so the
            // enabled state of Run reflects the restored selections and numbers.
            Initialize();
            kryptonButtonOK.Enabled = ValidateFormData();
            // The window is shown only when EvroRix is the application owner, the ribbon's
            // calibrate button flag is set and the project action is Search. Otherwise the method
            // returns after initializing, without showing anything and without changing the
            // result.
            if ( (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix) && 
                ApplicationSpace.Workspace.RibbonBarHomeTabCalibrationGroupOptions.CalibrateFindingsButtonClicked &&
                (ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search)
                )
            {
                // Resetting to None lets the check after base.ShowDialog tell a result set by the
                // Run or Cancel handler apart from a close by other means, such as the title-bar
                // close button.
                m_dr = System.Windows.Forms.DialogResult.None;
                System.Windows.Forms.DialogResult baseResult = base.ShowDialog();
                if (m_dr == System.Windows.Forms.DialogResult.None)
                {
                    // Trace: Run sets OK before calling Close, so m_dr is no longer None and the
                    // base result is ignored. Closing the window directly leaves None, so the base
                    // result is stored through the setter, which raises the event only if that
                    // result is OK.
                    DialogResult = baseResult;
                }
            }
        }

        /// <summary>
        /// Sets form widgets and associated members to default values.
        /// </summary>
        public void SetDefaultValues()
        {
            // Clear the dialog result.
            m_dr = System.Windows.Forms.DialogResult.None;
            m_selectedColName = "";
            // Calibrations.SetDefaultValues also runs from ClearOnCloseProject. The null check
            // lets the constructor call this method before any workspace exists.
            if (ApplicationSpace.Workspace != null)
            {
                ApplicationSpace.Workspace.Calibrations.SetDefaultValues();
            }
        }

        /// <summary>Gets the OK button.</summary>
        /// <returns></returns>
        public Krypton.Toolkit.KryptonButton GetOKButton()
        {
            return kryptonButtonOK;
        }

        /// <summary>
        /// Prepares the controls for one showing. On a rerun it saves the current shared settings
        /// as PreFindingCalibrationContent, loads the settings stored for the selected column if
        /// there are any, and labels the button Rerun. It then fills the three combo boxes and the
        /// two number boxes, and on a rerun locks every input so the earlier settings are reused
        /// unchanged.
        /// </summary>
        private void Initialize()
        {
            if (ApplicationSpace.Workspace.Calibrations.ReRun)
            {
                // The snapshot is a copy, so switching to the column's stored settings below does
                // not alter it; OK and Cancel copy it back when closing.
                ApplicationSpace.Workspace.Calibrations.PreFindingCalibrationContent
                    = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.Copy();
                // If nothing is stored under m_selectedColName, for example while it is still
                // empty, the current settings stay in place and only the button text changes.
                if ( ApplicationSpace.Workspace.Calibrations.ColToCalibrationContentDict.ContainsKey(m_selectedColName))
                {
                    ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent
                        = ApplicationSpace.Workspace.Calibrations.ColToCalibrationContentDict[m_selectedColName].Copy();
                } 
                kryptonButtonOK.Text = "Rerun";
            }
            else
            {
                kryptonButtonOK.Text = "Run";
            }
            // The Fill methods read FindingCalibrationContent, so they run after the rerun swap
            // above and show the column's stored names.
            FillCostObjectNamesComboBoxControl();
            FillInputNamesComboBoxControl();
            FillMetricsComboBoxControl();

            // Missing settings, or an unset value, fall back to a tolerance of 0.5 and 30
            // iterations; otherwise the stored number is shown as text.
            if (ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent == null || !ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.Tolerance.HasValue)
            {
                textBoxTolerance.Text = "0.5";
            }
            else
            {
                textBoxTolerance.Text = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.Tolerance.ToString();
            }
            if (ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent == null || !ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.Iterations.HasValue)
            {
                textBoxIterations.Text = "30";
            }
            else
            {
                textBoxIterations.Text = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.Iterations.ToString();
            }
            // On a rerun the user can only press Rerun or Cancel; every input is read-only.
            kryptonComboBoxCostObjectName.Enabled = !ApplicationSpace.Workspace.Calibrations.ReRun;
            kryptonComboBoxInputName.Enabled = !ApplicationSpace.Workspace.Calibrations.ReRun;
            kryptonComboBoxTargetName.Enabled = !ApplicationSpace.Workspace.Calibrations.ReRun;
            textBoxTolerance.Enabled = !ApplicationSpace.Workspace.Calibrations.ReRun;
            textBoxIterations.Enabled = !ApplicationSpace.Workspace.Calibrations.ReRun;
        }

        /// <summary>
        /// Builds a placeholder input finding named "temp finding" with one Data Point content of
        /// value 0. It copies the workspace's distribution and cost object tables when they exist,
        /// plus the tree view filter conditions and the data grid table. The Run handler uses it
        /// when no finding is current, so the calibration export still has a finding and data to
        /// carry. The Level column is dropped from the copied grid table if present.
        /// </summary>
        public void CreateDummyFinding(ref Finding newFinding)
        {
            FindingContent fc = new(Guid.NewGuid());
            fc.Name = "temp finding";
            fc.ColumnName = "temp";
            fc.Value = 0.0;
            fc.Method = GlobalDefinitions.FindingMethodDict[GlobalDefinitions.FindingMethodEnum.Data];
            fc.Type = "Data Point";
            fc.RSquare = null;
            fc.StdEOrStdD = null;
            fc.DistributionDataTable = ApplicationSpace.Workspace.DistributionDataTable == null ? null : ApplicationSpace.Workspace.DistributionDataTable.Copy();
            fc.CostObjectDataTable = ApplicationSpace.Workspace.CostObjectDataTable == null ? null : ApplicationSpace.Workspace.CostObjectDataTable.Copy();
            // The finding takes the content's new Guid as its Id, and the content is stored under
            // its own name as the key.
            newFinding.Id = fc.FindingId;
            newFinding.Type = GlobalDefinitions.FindingType.InputFinding;
            newFinding.FindingContents.Add(fc.Name, fc.Copy());
            newFinding.Name = fc.Name;
            newFinding.FilterConditions = ApplicationSpace.Workspace.TreeViewFilterConditions.Copy();
            newFinding.DataGridDataTable = ApplicationSpace.Workspace.DataGridDataTable.Copy();
            if (newFinding.DataGridDataTable.Columns.Contains("Level"))
            {
                newFinding.DataGridDataTable.Columns.Remove("Level");
            }
        }

        /// <summary>
        /// Prepares an input or target name for the calibration call by deleting newline, carriage
        /// return and tab characters, then a trailing suffix. The suffix test looks only at the
        /// end, but Replace deletes every occurrence: Weight_input becomes Weight, while
        /// a_input_b_input becomes a_b. The _metric test runs on the result of the _input step.
        /// </summary>
        private string RemoveSpecialChars(string inString)
        {
            inString = inString.Replace("\n", string.Empty);
            inString = inString.Replace("\r", string.Empty);
            inString = inString.Replace("\t", string.Empty);
            if (inString.EndsWith("_input"))
            {
                inString = inString.Replace("_input", string.Empty);
            }
            if (inString.EndsWith("_metric"))
            {
                inString = inString.Replace("_metric", string.Empty);
            }
            return inString;
        }

        /// <summary>
        /// Runs the calibration and applies its results, in this order. It copies the controls into
        /// FindingCalibrationContent, exports the current or a placeholder finding to a temporary
        /// file, and calls RunBatchCalibrations. It writes each returned value into a Double column
        /// named input-target, records the status for each row, and stores a copy of the settings
        /// under that column name. It then deletes the temporary files, raises the OK event,
        /// registers a new column and its cost object inputs, refreshes search and the grid,
        /// restores the rerun snapshot and closes.
        /// </summary>
        public void kryptonButtonOK_Click(object sender, EventArgs e)
        {
            // The handler is public and can be called directly, so it refuses to run when
            // validation has left the button disabled.
            if (!kryptonButtonOK.Enabled)
            {
                throw new Exception("OK button is disabled!");
            }
            // With no calibration settings object, the handler skips the run and only resets and
            // closes.
            if (ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent != null)
            {
                // Update calibration finding with new values.
                UpdateCalibFinding();
                string tmpKBDBPath = string.Empty;
                Finding calibrateFinding;
                bool ReRunCalibration = false;
                ApplicationSpace.Workspace.TempEvroRixFile.CreateKBFolder();
                Findings findings = new Findings();
                // ReRunCalibration records that an existing finding was calibrated, so that
                // finding is edited and pushed back to the controls after the results are applied;
                // otherwise a placeholder from CreateDummyFinding carries the data.
                if (ApplicationSpace.Workspace.FindingContent is null)
                {
                    calibrateFinding = new Finding();
                    CreateDummyFinding(ref calibrateFinding);
                    findings.Add(calibrateFinding);
                }
                else
                {
                    calibrateFinding = ApplicationSpace.Workspace.ProjectFindings.GetFinding(ApplicationSpace.Workspace.FindingContent.FindingId);
                    findings.Add(calibrateFinding);
                    ReRunCalibration = true;
                }
                // The export format follows the application option. With batch finding creation,
                // the finding and its grid table are saved as a dataset database in the knowledge
                // base folder; otherwise the findings are exported to a file in the temp path.
                // Either path becomes the first argument of RunBatchCalibrations.
                if (ApplicationSpace.ApplicationOptions.BatchFindingCreation)
                {
                    tmpKBDBPath = ApplicationSpace.Workspace.TempEvroRixFile.KBFolderPath + "calibrateFindings.tpds";
                    var tmpKBDB = new DataSetDBInfo();
                    tmpKBDB.DataSetId = Guid.NewGuid();
                    tmpKBDB.Name = "calibrateFindings";
                    tmpKBDB.Version = ApplicationSpace.ApplicationInfo.GetVersion();
                    tmpKBDB.TimeStamp = DateTime.UtcNow;
                    tmpKBDB.ConnectionString = "DataSource = " + tmpKBDBPath;
                    Categories cats = new();
                    ApplicationSpace.Workspace.SaveDataSetToDatabase(tmpKBDB, calibrateFinding.DataGridDataTable, findings, cats, false);
                }
                else
                {
                    tmpKBDBPath = GlobalDefinitions.GetTempPath() + "calibrateFindings.tpfnd";
                    try
                    {
                        ApplicationSpace.Workspace.ExportFindings(findings, tmpKBDBPath, true);
                    }
                    catch (Exception fex)
                    {
                        // An export failure is only shown to the user; the run then continues with
                        // the same path.
                        ApplicationSpace.EvroRixMessageBox.Show(fex.Message);
                    }
                }
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                // The iteration count is parsed from the box rather than taken from the stored
                // content, so both must agree. ValidateFormData keeps Run disabled until the text
                // parses.
                int iterations = Int32.Parse(textBoxIterations.Text);
                DateTime startDate = DateTime.Now;
                // Empty date strings select defaults: the start is now, and the end is one year
                // after whichever start is used. A stored date is parsed with DateTime.Parse,
                // which throws on text it cannot read.
                if (ApplicationSpace.Workspace.Calibrations.StartDate != "")
                {
                    startDate = DateTime.Parse(ApplicationSpace.Workspace.Calibrations.StartDate);
                }
                DateTime endDate = startDate.AddYears(1);
                if (ApplicationSpace.Workspace.Calibrations.EndDate != "")
                {
                    endDate = DateTime.Parse(ApplicationSpace.Workspace.Calibrations.EndDate);
                }
                string costObjectName = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.CostObjectName;
                // The Definition Name entry is passed to the API as an empty cost object name.
                if (ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.CostObjectName == m_useCODefColumn)
                {
                    costObjectName = "";
                }
                // The names go through RemoveSpecialChars only for this call; the column name and
                // the maps below use the unstripped InputName and TargetName. UpdateCalibFinding
                // has just set Tolerance, so Value is available here.
                TruePlanningApi_16_4.DataSet calibResults = ApplicationSpace.ComApp.RunBatchCalibrations(
                    tmpKBDBPath,
                    RemoveSpecialChars(ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName),
                    RemoveSpecialChars(ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName),
                    costObjectName,
                    ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.Tolerance.Value,
                    iterations,
                    startDate,
                    endDate
                    );
                // The input column's info is copied and marked as a calibrated input that records
                // its input and output names; the project's stored info is left as it was.
                ColumnInfo ci = ApplicationSpace.Workspace.Project.GetColumnInfoByColumnName(ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName).Copy();
                // The result column is named input-target, for example Weight of
                // Structure-Estimated Cost. The same name keys ColToCalibrationContentDict and, in
                // lower case, the project's column info maps.
                string name = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName + "-" + ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName;
                ci.UnitConversion.CalibColumnInfo.Calibrated = true;
                ci.UnitConversion.CalibColumnInfo.InputName = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName;
                ci.UnitConversion.CalibColumnInfo.OutputName = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName;
                ci.UnitConversion.Kind = GlobalDefinitions.Kind.CalibratedInput;
                // An existing column with that name is reused and its map entries are replaced
                // with the new column info, so a rerun overwrites earlier values in place.
                // Otherwise a nullable Double column is appended, and the map entries and cost
                // object inputs are added further down, where colIndex is -1.
                int colIndex = ApplicationSpace.Workspace.EvroRixDBDataTable.Columns.IndexOf(name);
                DataColumn newColumn = new();
                if (colIndex != -1)
                {
                    newColumn = ApplicationSpace.Workspace.EvroRixDBDataTable.Columns[colIndex];
                    // Update InputLongNameLowerCaseColInfos and MangledColumnNameColInfos if the column already exists.
                    if (ApplicationSpace.Workspace.Project.MangledColumnNameColInfos.ContainsKey(name.ToLower()))
                    {
                        ApplicationSpace.Workspace.Project.MangledColumnNameColInfos[name.ToLower()] = ci.Copy();
                    }
                    if (ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos.ContainsKey(name.ToLower()))
                    {
                        ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos[name.ToLower()] = ci.Copy();
                    }
                }
                else
                {
                    newColumn = ApplicationSpace.Workspace.EvroRixDBDataTable.Columns.Add(name, typeof(Double));
                    newColumn.AllowDBNull = true;
                }
                // The index-2 column of the returned grid holds the data, five rows per record:
                // cost object id, a number not used here, the calibrated value, a status code and
                // a status description.
                Array colData = (Array)calibResults.GetGrid(0);
                int nrData = colData.Length / 3;
                // The status maps are cleared so they describe only this run.
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.DataCalibrationStatus.Clear();
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.DataCalibrationStatusDesc.Clear();
                Dictionary<string, double> dck = new();
                for (int dcnt = 0; dcnt < nrData; )
                {
                    object coid = colData.GetValue(dcnt, 2);
                    object number1 = colData.GetValue(dcnt + 1, 2);
                    object valueOnThisLine = colData.GetValue(dcnt + 2, 2);
                    object status = colData.GetValue(dcnt + 3, 2);
                    object statusDesc = colData.GetValue(dcnt + 4, 2);
                    // Rows are matched on the Id column, first in the main data table and then in
                    // the finding's own grid table; a record whose id matches neither is skipped.
                    DataRow[] foundRow = ApplicationSpace.Workspace.EvroRixDBDataTable.Select("Id='" + coid.ToString() + "'");
                    if (foundRow.Length == 0)
                    {
                        FindingContent fc = calibrateFinding.FindingContents[0] as FindingContent;
                        foundRow = calibrateFinding.DataGridDataTable.Select("Id='" + coid.ToString() + "'");
                    }
                    if (foundRow.Length == 0)
                    {
                        dcnt += 5;
                        continue;
                    }
                    // Only the first matching row is written. The value must be a boxed double for
                    // this unboxing cast, and an id repeated in the results makes dck.Add throw,
                    // because dictionary keys must be unique.
                    foundRow[0][newColumn.Ordinal] = (double)valueOnThisLine;
                    dck.Add(coid.ToString(), (double)valueOnThisLine);
                    // The status code is converted to int and cast to CalibrationStatus; the
                    // description is kept as text under the same id.
                    ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.DataCalibrationStatus.Add(coid.ToString(), (GlobalDefinitions.CalibrationStatus)Convert.ToInt32(status));
                    ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.DataCalibrationStatusDesc.Add(coid.ToString(), statusDesc.ToString());
                    dcnt += 5;
                }
                // A copy of the settings is stored under the column name; Initialize looks it up
                // there when this column is rerun later.
                if (ApplicationSpace.Workspace.Calibrations.ColToCalibrationContentDict.ContainsKey(name))
                {
                    ApplicationSpace.Workspace.Calibrations.ColToCalibrationContentDict[name] = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.Copy();
                }
                else
                {
                    ApplicationSpace.Workspace.Calibrations.ColToCalibrationContentDict.Add(name, ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.Copy());
                }
                // Both the exported file and the temporary folder are removed before the OK result
                // is raised.
                File.Delete(tmpKBDBPath);
                ApplicationSpace.Workspace.TempEvroRixFile.DeleteTempFolder();
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                // This assignment raises OnCalibrateFindingsFormButtonClicked, so subscribers run
                // before the column maps, cost object inputs and grid refresh below.
                DialogResult = System.Windows.Forms.DialogResult.OK;
                // Only a newly added column is registered. Its column info goes into both maps
                // under the lower-case name, and each cost object that received a value gets a
                // calibrated CostObjectInput. That input holds the value as text together with the
                // column's data type, country, base year and units.
                if (colIndex == -1)
                {
                    ApplicationSpace.Workspace.Project.MangledColumnNameColInfos.Add(name.ToLower(), ci);
                    // The long-name map gets a copy of the column info for the new key.
                    ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos.Add(name.ToLower(), ci.Copy());

                    foreach (KeyValuePair<string, double> kvp in dck)
                    {
                        CostObjectInput co = new();
                        co.Name = name;
                        co.ShortName = name;
                        co.DataType = ci.UnitConversion.ValueTypeShortName;
                        co.UserValue.Total = kvp.Value.ToString();
                        co.Country = ci.UnitConversion.CountryId;
                        co.EconomicBaseYear = ci.UnitConversion.EconomicBaseYear;
                        co.Units = ci.UnitConversion.Unit;
                        co.Calibrated = true;
                        // Ids come back from the results as text and are parsed into Guids to look
                        // up the cost object; Guid.Parse throws on text that is not a Guid, and a
                        // null lookup result is skipped.
                        Guid id = Guid.Parse((kvp.Key));
                        CostObject costObject = (CostObject)(ApplicationSpace.Workspace.Project.CostObjects[id]);
                        if ( costObject != null)
                        {
                            costObject.Inputs.Add(co.ShortName, co);
                        }
                    }
                }

                // The calibrated column is moved directly after its input column. If the input
                // column is not in the table, IndexOf gives -1 and the column moves to position 0.
                int tmpInIdx = ApplicationSpace.Workspace.EvroRixDBDataTable.Columns.IndexOf(ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName);
                ApplicationSpace.Workspace.EvroRixDBDataTable.Columns[name].SetOrdinal(tmpInIdx + 1);
                // This is a shallow copy AND removes any set DataView.Sort applied prior.
                ApplicationSpace.Workspace.EvroRixDBDataTable = ApplicationSpace.Workspace.EvroRixDBDataTable;
                // The search is rerun so the views pick up the changed table before an existing
                // finding is edited and the new column is selected in the main grid.
                ApplicationSpace.SearchUserControl.DoSearch();
                if (ReRunCalibration)
                {
                    ApplicationSpace.Workspace.EditFinding(calibrateFinding, calibrateFinding.FindingContents[0] as FindingContent);
                    ApplicationSpace.Workspace.PushFindingToControls();
                }
                ApplicationSpace.MainDataGridUserControl.SelectNewCalibratedColumn(name);
            }
            // Reached on both paths, including when no settings object existed. The selected
            // column is cleared, and on a rerun the snapshot from Initialize is restored, so the
            // shared settings return to what they were before this dialog loaded the column's
            // settings.
            m_selectedColName = "";
            if (ApplicationSpace.Workspace.Calibrations.ReRun)
            {
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent = ApplicationSpace.Workspace.Calibrations.PreFindingCalibrationContent.Copy();
            }
            this.Close();
        }

        /// <summary>Event handler for Cancel button Click event</summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void kryptonButtonCancel_Click(object sender, EventArgs e)
        {
            // Cancel goes through this form's setter, which raises no event; the same reset and
            // restore as on the Run path follow before closing.
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
            m_selectedColName = "";
            if (ApplicationSpace.Workspace.Calibrations.ReRun)
            {
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent = ApplicationSpace.Workspace.Calibrations.PreFindingCalibrationContent.Copy();
            }
            this.Close();
        }

        /// <summary>
        /// Copies the controls into the shared settings, using fixed defaults for any combo box
        /// left empty. The number conversions throw on text that does not parse; Run is enabled
        /// only after ValidateFormData has seen both values parse with the same current culture.
        /// </summary>
        private void UpdateCalibFinding()
        {
            if (kryptonComboBoxCostObjectName.SelectedItem is null)
            {
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.CostObjectName = "Hardware Component";
            }
            else
            {
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.CostObjectName = kryptonComboBoxCostObjectName.SelectedItem.ToString();
            }
            if (kryptonComboBoxInputName.SelectedItem is null)
            {
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName = "Weight of Structure";
            }
            else
            {
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName = kryptonComboBoxInputName.SelectedItem.ToString();
            }
            if (kryptonComboBoxTargetName.SelectedItem is null)
            {
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName = "Estimated Cost";
            }
            else
            {
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName = kryptonComboBoxTargetName.SelectedItem.ToString();
            }
            ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.Tolerance = Convert.ToDouble(textBoxTolerance.Text);
            ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.Iterations = Int32.Parse(textBoxIterations.Text);
        }

        /// <summary>Validate the form data.</summary>
        /// <returns>Boolean</returns>
        private bool ValidateFormData()
        {
            // Run is enabled only when all three combo boxes have a selection, the tolerance
            // parses as a double, the iterations parse as an int, and the workspace data table
            // exists. Any value that parses passes, including 0 or a negative count.
            if (kryptonComboBoxCostObjectName.SelectedItem is null)
            {
                return false;
            }
            if (kryptonComboBoxInputName.SelectedItem is null)
            {
                return false;
            }
            if (kryptonComboBoxTargetName.SelectedItem is null)
            {
                return false;
            }
            // IsNullOrWhiteSpace already covers the empty case. Both values must also parse as
            // numbers before Run is enabled.
            if (String.IsNullOrEmpty(textBoxTolerance.Text) || String.IsNullOrWhiteSpace(textBoxTolerance.Text))
            {
                return false;
            }
            if (String.IsNullOrEmpty(textBoxIterations.Text) || String.IsNullOrWhiteSpace(textBoxIterations.Text))
            {
                return false;
            }
            if (!Double.TryParse(textBoxTolerance.Text, out _) || !Int32.TryParse(textBoxIterations.Text, out _))
            {
                return false;
            }
            if (!DataSourceAvailable())
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// This event handler is called when the Input Name Text Box text changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void textBoxInputName_TextChanged(object sender, EventArgs e)
        {
            kryptonButtonOK.Enabled = ValidateFormData();
        }

        /// <summary>
        /// This event handler is called when the Cost Object Text Box text changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void textBoxCostObjectName_TextChanged(object sender, EventArgs e)
        {
            kryptonButtonOK.Enabled = ValidateFormData();
        }

        /// <summary>
        /// This event handler is called when the Target Name Text Box text changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void textBoxTargetName_TextChanged(object sender, EventArgs e)
        {
            kryptonButtonOK.Enabled = ValidateFormData();
        }

        /// <summary>
        /// This event handler is called when the Tolerance Text Box text changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void textBoxTolerance_TextChanged(object sender, EventArgs e)
        {
            // Every edit of the tolerance or iteration text reruns validation, so clearing either
            // box disables Run at once.
            kryptonButtonOK.Enabled = ValidateFormData();
        }

        /// <summary>
        /// This event handler is called when the Iterations Text Box text changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void textBoxIterations_TextChanged(object sender, EventArgs e)
        {
            kryptonButtonOK.Enabled = ValidateFormData();
        }

        // Fills the CostObject Name(s) combo box.
        private void FillCostObjectNamesComboBoxControl()
        {
            // On a rerun with a cached list, the box keeps its items or gets a single item, the
            // stored cost object name. That name is selected without rebuilding the box, since the
            // control is disabled then.
            if (ApplicationSpace.Workspace.Calibrations.ReRun && ApplicationSpace.Workspace.Calibrations.CostObjectList.Count > 0)
            {
                if (kryptonComboBoxCostObjectName.Items.Count == 0)
                {
                    kryptonComboBoxCostObjectName.Items.Add(ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.CostObjectName);
                }
                kryptonComboBoxCostObjectName.SelectedItem = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.CostObjectName;
                return;
            }

            bool containsDefName = ApplicationSpace.Workspace.DataGridDataTable.Columns.Contains("Definition Name");
            // The names of non-parent cost object definitions are read from the COM application
            // only while the shared list is empty, so later openings reuse the list; duplicates
            // are skipped.
            if (ApplicationSpace.Workspace.Calibrations.CostObjectList.Count == 0)
            {
                foreach (TruePlanningApi_16_4.CostObjectDefinition costObjectDefinition in ApplicationSpace.ComApp.CostObjectDefinitions)
                {
                    if (!costObjectDefinition.IsParent && !ApplicationSpace.Workspace.Calibrations.CostObjectList.Contains(costObjectDefinition.Name)) {
                        ApplicationSpace.Workspace.Calibrations.CostObjectList.Add(costObjectDefinition.Name);
                    }
                }
            }

            // The Definition Name entry follows the current grid: it is added when a Definition
            // Name column exists and removed when it does not, so a list cached for earlier data
            // stays in step.
            if (containsDefName && !ApplicationSpace.Workspace.Calibrations.CostObjectList.Contains(m_useCODefColumn))
            {
                ApplicationSpace.Workspace.Calibrations.CostObjectList.Add(m_useCODefColumn);
            }

            if (!containsDefName && ApplicationSpace.Workspace.Calibrations.CostObjectList.Contains(m_useCODefColumn))
            {
                ApplicationSpace.Workspace.Calibrations.CostObjectList.Remove(m_useCODefColumn);
            }

            // The box is rebuilt from the shared list on each non-rerun showing and kept sorted,
            // so the list's own order does not matter.
            kryptonComboBoxCostObjectName.Items.Clear();
            kryptonComboBoxCostObjectName.Sorted = true;
            foreach (string costObjectName in ApplicationSpace.Workspace.Calibrations.CostObjectList)
            {
                kryptonComboBoxCostObjectName.Items.Add(costObjectName);
            }
            if (!containsDefName)
            {
                kryptonComboBoxCostObjectName.Items.Remove(m_useCODefColumn);
            }
            else if (ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.CostObjectName == "")
            {
                // With the Definition Name column present and no stored choice, the Definition
                // Name entry becomes the default selection.
                ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.CostObjectName = m_useCODefColumn;
            }
            if (ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.CostObjectName != "")
            {
                kryptonComboBoxCostObjectName.SelectedItem = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.CostObjectName;
            }
        }

        /// <summary>Event handler called when the Cost Object combo box selected item changes.</summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void kryptonComboBoxCostObjectName_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A cleared selection returns early, so the Run state is not recomputed then.
            if (kryptonComboBoxCostObjectName.SelectedItem is null)
            {
                return;
            }
            string costObjectName = kryptonComboBoxCostObjectName.SelectedItem.ToString();
            kryptonButtonOK.Enabled = ValidateFormData();
        }

        /// <summary>Event handler called when the Input Name combo box selected item changes.</summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void kryptonComboBoxInputName_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (kryptonComboBoxInputName.SelectedItem is null)
            {
                return;
            }
            kryptonButtonOK.Enabled = ValidateFormData();
        }

        //  Fills the input names combo box.
        private void FillInputNamesComboBoxControl()
        {
            // On a rerun the input box is reduced to the stored input name: the name is added if
            // the box is empty, or swapped in if the box's single item differs. A box with several
            // items is left as it is, and the stored name is then selected from it.
            if (ApplicationSpace.Workspace.Calibrations.ReRun)
            {
                if (kryptonComboBoxInputName.Items.Count == 0)
                {
                    kryptonComboBoxInputName.Items.Add(ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName);
                }
                else if (kryptonComboBoxInputName.Items.Count == 1)
                {
                    if (kryptonComboBoxInputName.Items[0].ToString() != ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName)
                    {
                        kryptonComboBoxInputName.Items.Clear();
                        kryptonComboBoxInputName.Items.Add(ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName);
                    }
                }
            }
            if (ApplicationSpace.Workspace.Calibrations.ReRun && kryptonComboBoxInputName.Items.Count > 0)
            {
                kryptonComboBoxInputName.SelectedItem = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName;
            }
            else
            {
                // Outside a rerun the names come from the main grid. The box is rebuilt only when
                // it is empty or its item count differs from the new list, so a list of equal
                // length keeps the earlier items. An empty or null stored name clears the
                // selection.
                List<string> inputList = ApplicationSpace.MainDataGridUserControl.GetInputListForCalibration();
                if (kryptonComboBoxInputName.Items.Count == 0 || kryptonComboBoxInputName.Items.Count != inputList.Count)
                {
                    kryptonComboBoxInputName.Items.Clear();
                    foreach (string inputName in inputList)
                    {
                        kryptonComboBoxInputName.Items.Add(inputName);
                    }
                    kryptonComboBoxInputName.Sorted = true;
                }
                if (ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName != null &&
                    ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName != "")
                {
                    kryptonComboBoxInputName.SelectedItem = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.InputName;
                }
                else
                {
                    kryptonComboBoxInputName.SelectedItem = null;
                }
            }

        }

        /// <summary>Event handler called when the Target Name combo box selected item changes.</summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void kryptonComboBoxTargetName_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (kryptonComboBoxTargetName.SelectedItem is null)
            {
                return;
            }
            kryptonButtonOK.Enabled = ValidateFormData();
        }

        //  Fills the metrics combo box.
        private void FillMetricsComboBoxControl()
        {
            // The stored target name is added as the only item only on a rerun with no data table
            // and an empty box. Whether or not this is a rerun, a box holding one item that
            // differs from the stored target is reduced to the stored target.
            if (ApplicationSpace.Workspace.Calibrations.ReRun && !DataSourceAvailable() && kryptonComboBoxTargetName.Items.Count == 0)
            {
                kryptonComboBoxTargetName.Items.Add(ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName);
            }
            else if (kryptonComboBoxTargetName.Items.Count == 1)
            {
                if (kryptonComboBoxTargetName.Items[0].ToString() != ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName)
                {
                    kryptonComboBoxTargetName.Items.Clear();
                    kryptonComboBoxTargetName.Items.Add(ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName);
                }
            }
            if (ApplicationSpace.Workspace.Calibrations.ReRun && kryptonComboBoxTargetName.Items.Count > 0)
            {
                kryptonComboBoxTargetName.SelectedItem = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName;
            }
            else
            {
                // As with inputs, the box is rebuilt only when it is empty or when its count
                // differs from the list that GetMetricsListForCalibration returns.
                List<string> targetList = ApplicationSpace.MainDataGridUserControl.GetMetricsListForCalibration();
                if (kryptonComboBoxTargetName.Items.Count == 0 || kryptonComboBoxTargetName.Items.Count != targetList.Count)
                {
                    kryptonComboBoxTargetName.Items.Clear();
                    foreach (string target in targetList)
                    {
                        kryptonComboBoxTargetName.Items.Add(target);
                    }
                    kryptonComboBoxTargetName.Sorted = true;
                }
                if (ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName != null &&
                    ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName != "")
                {
                    kryptonComboBoxTargetName.SelectedItem = ApplicationSpace.Workspace.Calibrations.FindingCalibrationContent.TargetName;
                }
                else
                {
                    kryptonComboBoxTargetName.SelectedItem = null;
                }
            }
        }

        /// <summary>
        /// Filters keystrokes in the iterations box: control keys such as backspace pass, digits
        /// pass, and a period passes only if the text has none yet; setting Handled drops the key.
        /// Pasted text does not go through this filter and is caught by ValidateFormData instead.
        /// </summary>
        private void textBoxIterations_KeyPress(Object sender, KeyPressEventArgs e)
        {
            if (!char.IsControl(e.KeyChar)
                && !char.IsDigit(e.KeyChar)
                && (e.KeyChar != '.')
                )
            {
                e.Handled = true;
            }

            // Allow only one decimal point.
            if (e.KeyChar == '.' && (sender as TextBox).Text.IndexOf('.') > -1)
            {
                e.Handled = true;
            }
        }

        private void ClearInputsMetrics()
        {
            kryptonComboBoxInputName.Items.Clear();
            kryptonComboBoxTargetName.Items.Clear();
        }

        /// <summary>
        /// Used when a project closes. Input and target items are emptied so the next opening
        /// refills them from the grid, the cost object selection is cleared while its items stay,
        /// and the shared calibration settings are reset.
        /// </summary>
        public void ClearOnCloseProject()
        {
            ClearInputsMetrics();
            kryptonComboBoxCostObjectName.SelectedItem = null;
            ApplicationSpace.Workspace.Calibrations.SetDefaultValues();
        }

        /// <summary>
        /// These setters change the controls from code; the SelectedIndexChanged or TextChanged
        /// events that follow revalidate the Run button just as a user edit would.
        /// </summary>
        public void SetCostObject(string coName)
        {
            kryptonComboBoxCostObjectName.SelectedItem = coName;
        }

        public void SetInputName(string inputName)
        {
            kryptonComboBoxInputName.SelectedItem = inputName;
        }

        public void SetTargetName(string targetName)
        {
            kryptonComboBoxTargetName.SelectedItem = targetName;
        }

        public void SetTolerance(string toleranceValue)
        {
            textBoxTolerance.Text = toleranceValue;
        }

        public void SetIterations(string iterationsValue)
        {
            textBoxIterations.Text = iterationsValue;
        }

        /// <summary>
        /// Disposes the designer components when disposing is true, then lets the base form release
        /// the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. The three combo boxes are drop-down lists, so only listed items can be
        /// selected. Each combo's SelectedIndexChanged, the two number boxes' TextChanged, the
        /// iterations KeyPress filter and the two buttons' Click handlers are wired up here.
        /// </summary>
        private void InitializeComponent()
        {
            this.kryptonComboBoxInputName = new Krypton.Toolkit.KryptonComboBox();
            this.kryptonComboBoxTargetName = new Krypton.Toolkit.KryptonComboBox();
            this.kryptonLabelInputName = new Krypton.Toolkit.KryptonLabel();
            this.kryptonLabelTargetName = new Krypton.Toolkit.KryptonLabel();
            this.kryptonLabelTolerance = new Krypton.Toolkit.KryptonLabel();
            this.textBoxTolerance = new System.Windows.Forms.TextBox();
            this.kryptonLabelCostObjectName = new Krypton.Toolkit.KryptonLabel();
            this.kryptonComboBoxCostObjectName = new Krypton.Toolkit.KryptonComboBox();
            this.kryptonButtonOK = new Krypton.Toolkit.KryptonButton();
            this.kryptonButtonCancel = new Krypton.Toolkit.KryptonButton();
            this.kryptonLabelIterations = new Krypton.Toolkit.KryptonLabel();
            this.textBoxIterations = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboBoxInputName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboBoxTargetName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboBoxCostObjectName)).BeginInit();
            this.SuspendLayout();
            // 
            // kryptonComboBoxInputName
            // 
            this.kryptonComboBoxInputName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.kryptonComboBoxInputName.DropDownWidth = 155;
            this.kryptonComboBoxInputName.IntegralHeight = false;
            this.kryptonComboBoxInputName.Location = new System.Drawing.Point(8, 82);
            this.kryptonComboBoxInputName.Margin = new System.Windows.Forms.Padding(0);
            this.kryptonComboBoxInputName.Name = "kryptonComboBoxInputName";
            this.kryptonComboBoxInputName.Size = new System.Drawing.Size(297, 22);
            this.kryptonComboBoxInputName.TabIndex = 3;
            this.kryptonComboBoxInputName.SelectedIndexChanged += new System.EventHandler(this.kryptonComboBoxInputName_SelectedIndexChanged);
            // 
            // kryptonComboBoxTargetName
            // 
            this.kryptonComboBoxTargetName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.kryptonComboBoxTargetName.DropDownWidth = 155;
            this.kryptonComboBoxTargetName.IntegralHeight = false;
            this.kryptonComboBoxTargetName.Location = new System.Drawing.Point(8, 133);
            this.kryptonComboBoxTargetName.Margin = new System.Windows.Forms.Padding(0);
            this.kryptonComboBoxTargetName.Name = "kryptonComboBoxTargetName";
            this.kryptonComboBoxTargetName.Size = new System.Drawing.Size(297, 22);
            this.kryptonComboBoxTargetName.TabIndex = 5;
            this.kryptonComboBoxTargetName.SelectedIndexChanged += new System.EventHandler(this.kryptonComboBoxTargetName_SelectedIndexChanged);
            // 
            // kryptonLabelInputName
            // 
            this.kryptonLabelInputName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonLabelInputName.Location = new System.Drawing.Point(8, 59);
            this.kryptonLabelInputName.Name = "kryptonLabelInputName";
            this.kryptonLabelInputName.Size = new System.Drawing.Size(78, 20);
            this.kryptonLabelInputName.TabIndex = 2;
            this.kryptonLabelInputName.Values.Text = "Input Name:";
            // 
            // kryptonLabelTargetName
            // 
            this.kryptonLabelTargetName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonLabelTargetName.Location = new System.Drawing.Point(8, 110);
            this.kryptonLabelTargetName.Name = "kryptonLabelTargetName";
            this.kryptonLabelTargetName.Size = new System.Drawing.Size(84, 20);
            this.kryptonLabelTargetName.TabIndex = 4;
            this.kryptonLabelTargetName.Values.Text = "Target Name:";
            // 
            // kryptonLabelTolerance
            // 
            this.kryptonLabelTolerance.Location = new System.Drawing.Point(8, 195);
            this.kryptonLabelTolerance.Name = "kryptonLabelTolerance";
            this.kryptonLabelTolerance.Size = new System.Drawing.Size(87, 20);
            this.kryptonLabelTolerance.TabIndex = 8;
            this.kryptonLabelTolerance.Values.Text = "Tolerance (%):";
            // 
            // textBoxTolerance
            // 
            this.textBoxTolerance.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxTolerance.Location = new System.Drawing.Point(8, 221);
            this.textBoxTolerance.Name = "textBoxTolerance";
            this.textBoxTolerance.Size = new System.Drawing.Size(297, 20);
            this.textBoxTolerance.TabIndex = 9;
            this.textBoxTolerance.TextChanged += new System.EventHandler(this.textBoxTolerance_TextChanged);
            // 
            // kryptonLabelCostObjectName
            // 
            this.kryptonLabelCostObjectName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonLabelCostObjectName.Location = new System.Drawing.Point(8, 9);
            this.kryptonLabelCostObjectName.Name = "kryptonLabelCostObjectName";
            this.kryptonLabelCostObjectName.Size = new System.Drawing.Size(113, 20);
            this.kryptonLabelCostObjectName.TabIndex = 0;
            this.kryptonLabelCostObjectName.Values.Text = "Cost Object Name:";
            // 
            // kryptonComboBoxCostObjectName
            // 
            this.kryptonComboBoxCostObjectName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.kryptonComboBoxCostObjectName.DropDownWidth = 155;
            this.kryptonComboBoxCostObjectName.IntegralHeight = false;
            this.kryptonComboBoxCostObjectName.Location = new System.Drawing.Point(8, 32);
            this.kryptonComboBoxCostObjectName.Margin = new System.Windows.Forms.Padding(0);
            this.kryptonComboBoxCostObjectName.Name = "kryptonComboBoxCostObjectName";
            this.kryptonComboBoxCostObjectName.Size = new System.Drawing.Size(297, 22);
            this.kryptonComboBoxCostObjectName.TabIndex = 1;
            this.kryptonComboBoxCostObjectName.SelectedIndexChanged += new System.EventHandler(this.kryptonComboBoxCostObjectName_SelectedIndexChanged);
            // 
            // kryptonButtonOK
            // 
            this.kryptonButtonOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonButtonOK.Location = new System.Drawing.Point(148, 323);
            this.kryptonButtonOK.Name = "kryptonButtonOK";
            this.kryptonButtonOK.Size = new System.Drawing.Size(76, 25);
            this.kryptonButtonOK.TabIndex = 12;
            this.kryptonButtonOK.Values.Text = "Run";
            this.kryptonButtonOK.Click += new System.EventHandler(this.kryptonButtonOK_Click);
            // 
            // kryptonButtonCancel
            // 
            this.kryptonButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonButtonCancel.Location = new System.Drawing.Point(235, 323);
            this.kryptonButtonCancel.Name = "kryptonButtonCancel";
            this.kryptonButtonCancel.Size = new System.Drawing.Size(70, 25);
            this.kryptonButtonCancel.TabIndex = 13;
            this.kryptonButtonCancel.Values.Text = "Cancel";
            this.kryptonButtonCancel.Click += new System.EventHandler(this.kryptonButtonCancel_Click);
            // 
            // kryptonLabelIterations
            // 
            this.kryptonLabelIterations.Location = new System.Drawing.Point(8, 256);
            this.kryptonLabelIterations.Name = "kryptonLabelIterations";
            this.kryptonLabelIterations.Size = new System.Drawing.Size(64, 20);
            this.kryptonLabelIterations.TabIndex = 10;
            this.kryptonLabelIterations.Values.Text = "Iterations:";
            // 
            // textBoxIterations
            // 
            this.textBoxIterations.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxIterations.Location = new System.Drawing.Point(8, 280);
            this.textBoxIterations.Name = "textBoxIterations";
            this.textBoxIterations.Size = new System.Drawing.Size(297, 20);
            this.textBoxIterations.TabIndex = 11;
            this.textBoxIterations.TextChanged += new System.EventHandler(this.textBoxIterations_TextChanged);
            this.textBoxIterations.KeyPress += new KeyPressEventHandler(this.textBoxIterations_KeyPress);
            // 
            // CalibrateFindingsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(317, 362);
            this.Controls.Add(this.textBoxIterations);
            this.Controls.Add(this.kryptonLabelIterations);
            this.Controls.Add(this.kryptonButtonCancel);
            this.Controls.Add(this.kryptonButtonOK);
            this.Controls.Add(this.kryptonLabelCostObjectName);
            this.Controls.Add(this.kryptonLabelTargetName);
            this.Controls.Add(this.kryptonComboBoxTargetName);
            this.Controls.Add(this.kryptonLabelInputName);
            this.Controls.Add(this.kryptonLabelTolerance);
            this.Controls.Add(this.textBoxTolerance);
            this.Controls.Add(this.kryptonComboBoxCostObjectName);
            this.Controls.Add(this.kryptonComboBoxInputName);
            this.Name = "CalibrateFindingsForm";
            this.Text = "Calibrate Findings";
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboBoxInputName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboBoxTargetName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonComboBoxCostObjectName)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        /// <summary>
        /// Controls created in InitializeComponent; the accessors and setters above expose several
        /// of them to other code.
        /// </summary>
        private Krypton.Toolkit.KryptonLabel kryptonLabelInputName;
        private Krypton.Toolkit.KryptonComboBox kryptonComboBoxInputName;
        private Krypton.Toolkit.KryptonLabel kryptonLabelCostObjectName;
        private Krypton.Toolkit.KryptonComboBox kryptonComboBoxCostObjectName;
        private Krypton.Toolkit.KryptonLabel kryptonLabelTargetName;
        private Krypton.Toolkit.KryptonComboBox kryptonComboBoxTargetName;
        private Krypton.Toolkit.KryptonLabel kryptonLabelTolerance;
        private System.Windows.Forms.TextBox textBoxTolerance;
        private Krypton.Toolkit.KryptonLabel kryptonLabelIterations;
        private System.Windows.Forms.TextBox textBoxIterations;
        private Krypton.Toolkit.KryptonButton kryptonButtonOK;
        private Krypton.Toolkit.KryptonButton kryptonButtonCancel;
        private System.ComponentModel.IContainer components;
    }
}
