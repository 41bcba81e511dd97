/*
 * Lets the user choose a data set file, edit its description and tag list, and save the current
 * workspace contents to that file through the workspace database engine. Choosing a path drives
 * the flow. The path is matched against a cached main data set table to get an id, any existing
 * file's info row is loaded into the form, and the tag choices are rebuilt. Every input change
 * ends in HandleControlState, which runs ValidateValues and turns its single error result into
 * button states and error labels. The main table and tag list are loaded on each SetDefaultValues
 * call and reused by later path changes. OK deletes the old record, saves, and restores the old
 * file if the save fails.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Newtonsoft.Json;
using ValvoVex;
using ValvoVex.Model;

namespace EvroRix
{
    /// <summary>
    /// The KryptonForm used for adding a data set to a TruePlanning Workspace.
    /// </summary>
    public class SaveDataSetForm : Krypton.Toolkit.KryptonForm
    {
        #region Variables

        // Designer
        private IContainer components = null;
        private Krypton.Toolkit.KryptonLabel kryptonLabelDescription;
        private Krypton.Toolkit.KryptonTextBox kryptonTextBoxDescription;
        private Krypton.Toolkit.KryptonLabel kryptonLabelAvailableTags;
        private Krypton.Toolkit.KryptonButton kryptonButtonAdd;
        private Krypton.Toolkit.KryptonButton kryptonButtonRemove;
        private Krypton.Toolkit.KryptonListBox kryptonListBoxAvailableTags;
        private Krypton.Toolkit.KryptonTextBox kryptonTextBoxTag;
        private Krypton.Toolkit.KryptonListBox kryptonListBoxTagsForThisDataSet;
        private Krypton.Toolkit.KryptonButton kryptonButtonOK;
        private Krypton.Toolkit.KryptonButton kryptonButtonCancel;
        private Krypton.Toolkit.KryptonLabel kryptonLabelTagsForThisDataSet;
        private System.Windows.Forms.Label labelDataSetErrorMessage;
        private System.Windows.Forms.Label labelTagForThisDataSetErrorMessage;
        private System.Windows.Forms.Label labelTagNameErrorMessage;
        private Krypton.Toolkit.KryptonLabel kryptonLabelFile;
        private Krypton.Toolkit.KryptonTextBox kryptonTextBoxFile;
        private Krypton.Toolkit.KryptonButton kryptonButtonBrowse;
        private Krypton.Toolkit.KryptonCheckBox kryptonCheckBoxAddToTruePlanningDB;

        /// <summary>
        /// DataSet table read from the main cache database, or null when there is no workspace;
        /// GetDataSetId scans it to reuse the id of a file that is already known.
        /// </summary>
        private DataTable _mainDataSetDBInfo = new DataTable();
        /// <summary>
        /// Info for the path in the file box. FillDataSetDBInfo clears and refills the same object
        /// on every path change, and SaveDataSetToDB finally hands it to the workspace save.
        /// </summary>
        private DataSetDBInfo _curDataSetDBInfo = new DataSetDBInfo();
        /// <summary>
        /// Sorted union of the global available tags and the keywords of every row in the main
        /// table; FillExistingTags copies it rather than changing it.
        /// </summary>
        private List<string> _existingTagsFromMainDataSetDBInfo = new List<string>();
        #endregion

        #region Constructors
        public SaveDataSetForm()
        {
            // SetDefaultValues runs after InitializeComponent because it writes to the designer
            // controls, which are null fields until InitializeComponent creates them.
            Icon = Properties.Resources.MainIcon;
            InitializeComponent();
            SetDefaultValues();
        }
        /// <summary>
        /// Reloads the shared tag list from the main database, then resets every input. The
        /// available tags list is cleared near the end, so even when clearing a non-empty file box
        /// fires DataSetNameChanged and refills that list, the form still starts with it empty.
        /// </summary>
        public void SetDefaultValues()
        {
            FillExistingTagsFromMainDataSetDBInfo();

            // Set default states for the controls
            kryptonTextBoxFile.Text = string.Empty;
            kryptonTextBoxFile.Enabled = true;
            kryptonTextBoxDescription.Text = string.Empty;
            kryptonTextBoxTag.Text = string.Empty;
            kryptonListBoxAvailableTags.Items.Clear();
            kryptonListBoxTagsForThisDataSet.Items.Clear();
            labelTagNameErrorMessage.Text = string.Empty;
            // Defaults the checkbox to on; its value is passed unchanged as the last argument of
            // the workspace save.
            kryptonCheckBoxAddToTruePlanningDB.Checked = true;
            // Add and Remove start disabled; HandleControlState later recomputes both from the
            // typed tag and the list selections.
            kryptonButtonAdd.Enabled = false;
            kryptonButtonRemove.Enabled = false;
            kryptonButtonAdd.Enabled = false;
        }
        #endregion

        #region Event Handlers
        /// <summary>
        /// The file box is read-only in the designer, so this fires on Browse results and on
        /// resets. It reloads everything tied to the path.
        /// </summary>
        private void kryptonTextBoxFile_TextChanged(object sender, EventArgs e)
        {
           DataSetNameChanged(kryptonTextBoxFile.Text);
        }
        private void kryptonTextBoxTag_TextChanged(object sender, EventArgs e)
        {
            HandleControlState();
        }
        private void kryptonListBoxAvailableTags_SelectedIndexChanged(object sender, EventArgs e)
        {
            HandleControlState();
        }
        private void kryptonListBoxTagsForThisDataSet_SelectedIndexChanged(object sender, EventArgs e)
        {
            HandleControlState();
        }
        private void kryptonButtonBrowse_Click(object sender, EventArgs e)
        {
            // The dialog only picks a path; nothing is written until OK. The default folder is
            // used only when no path is set; otherwise the dialog opens with the current file name
            // filled in.
            SaveFileDialog sfd = new SaveFileDialog();
            sfd.Title = "Select a path and a file name for this data set";
            sfd.RestoreDirectory = true;
            if ((string.IsNullOrEmpty(kryptonTextBoxFile.Text)))
            {
                sfd.InitialDirectory = GlobalDefinitions.GetUserDataSetsPath();
            }
            // The part before the bar is the text shown in the dialog, and the part after it is
            // the file pattern the dialog lists.
            sfd.Filter = "TruePlanning DataSet Files | *.tpds";
            sfd.FileName = Path.GetFileNameWithoutExtension(kryptonTextBoxFile.Text);
            if (sfd.ShowDialog() == DialogResult.OK)
            {
                // Setting the text raises TextChanged, which reloads the info for the new path
                // before the HandleControlState call below.
                kryptonTextBoxFile.Text = sfd.FileName ?? string.Empty;
                HandleControlState();
            }
        }
        private void kryptonButtonAdd_Click(object sender, EventArgs e)
        {
            // Trimming means a tag made only of spaces adds nothing. One click adds from both
            // sources: the typed tag first, then each selected available tag. Contains skips tags
            // already listed, so 'a' typed while 'a' is also selected is added once. The
            // comparison is case-sensitive, so 'A' and 'a' both stay.
            string tagName = kryptonTextBoxTag.Text.Trim();
            // Add tagName from textbox
            if (tagName != string.Empty && !kryptonListBoxTagsForThisDataSet.Items.Contains(tagName))
            {
                kryptonListBoxTagsForThisDataSet.Items.Add(tagName);
            }

            // Add tag from availabel tags listbox
            foreach (object item in kryptonListBoxAvailableTags.SelectedItems)
            {
                if (!kryptonListBoxTagsForThisDataSet.Items.Contains(item.ToString()))
                {
                    kryptonListBoxTagsForThisDataSet.Items.Add(item.ToString());
                }
            }

            // Clear tags available tags 
            kryptonTextBoxTag.Text = string.Empty;
            // Clearing the text and the selection lets HandleControlState disable Add again,
            // because Add needs typed text or a selection.
            kryptonListBoxAvailableTags.ClearSelected();
            HandleControlState();
        }
        private void kryptonButtonRemove_Click(object sender, EventArgs e)
        {
            // Indices are removed from highest to lowest so each removal leaves the lower indices
            // valid. With items 1 and 3 selected in a list of five, removing 3 then 1 drops the
            // intended items. Ascending order would remove 1 and then the item that had been at 4.
            List<int> selectedIndices = kryptonListBoxTagsForThisDataSet.SelectedIndices.Cast<int>().OrderByDescending(index => index).ToList();
            foreach (int index in selectedIndices)
            {
                kryptonListBoxTagsForThisDataSet.Items.RemoveAt(index);
            }

            HandleControlState();
        }
        private void kryptonButtonOK_Click(object sender, EventArgs e)
        {
            // The file's existing record is deleted under the id resolved when the path was set,
            // before SaveDataSetToDB writes it again, so re-saving an existing file replaces its
            // entry rather than adding a second one with the same id. A copy of the old file is
            // kept until the save succeeds, and put back if it fails.
            string oldFileCopyPath = null;
            // The copy is taken before DeleteDatabase because the delete is also given the file
            // path. With no existing file the copy path stays null and there is nothing to
            // restore.
            if (File.Exists(kryptonTextBoxFile.Text))
            {
                // GetTempFileName creates an empty temp file, and Copy overwrites it because its
                // last argument is true.
                oldFileCopyPath = Path.GetTempFileName();
                File.Copy(kryptonTextBoxFile.Text, oldFileCopyPath, true);
            }
            ApplicationSpace.Workspace.DatabaseEngine.DeleteDatabase(_curDataSetDBInfo.DataSetId, kryptonTextBoxFile.Text);
            bool saved = SaveDataSetToDB();
            if (oldFileCopyPath != null)
            {
                // Only a failed save puts the old bytes back over the path. On success the new
                // file stays. The temp copy is deleted in both cases.
                if (!saved)
                {
                    File.Copy(oldFileCopyPath, kryptonTextBoxFile.Text, true);
                }
                File.Delete(oldFileCopyPath);
            }
            // The form closes whether or not the save worked; SaveDataSetToDB has already shown
            // any error.
            Close();
        }
        private void kryptonButtonCancel_Click(object sender, EventArgs e)
        {
            Close();
        }
        #endregion

        #region Helper Methods
        /// <summary>
        /// Initializes the Form and displays it modally when there is no owner
        /// </summary>
        public new void ShowDialog()
        {
            // Resets all inputs and recomputes control states each time the method is called, so a
            // reused instance does not keep the last file or tags.
            Initialize();
            // The base modal dialog is shown only when ApplicationSpace.Owner converts to zero.
            // Otherwise this call only resets the form, and DialogResult keeps its earlier value.
            if ((int)ApplicationSpace.Owner == 0)
            {
                DialogResult = base.ShowDialog();
            }
        }

        /// <summary>
        /// Common method to initialize and create the default values for the input and error controls.
        /// </summary>
        private void Initialize()
        {
            SetDefaultValues();
            HandleControlState();
        }
        /// <summary>
        /// Handles the state of the controls
        /// </summary>
        private void HandleControlState()
        {
            // Only one error is reported at a time, in ValidateValues' order: a file error hides a
            // missing-tags error, which in turn hides a semicolon error. The switch shows the
            // label for that error. Each block below resets the labels and buttons that the error
            // does not name, so labels from an earlier call are hidden again.
            kryptonButtonBrowse.Enabled = true;
            // Validated enables the appropriate error controls (label, text color, etc) and returns a generic error state if invalid values.
            GlobalDefinitions.SaveToDatabaseValidationErrorEnum validatedErrorState = ValidateValues();

            // Enable and disable the appropriate controls based on the validatedErrorState
            switch (validatedErrorState)
            {
                case GlobalDefinitions.SaveToDatabaseValidationErrorEnum.DataSetNameError:
                    kryptonButtonOK.Enabled = false;
                    labelDataSetErrorMessage.Visible = true;
                    labelDataSetErrorMessage.ForeColor = System.Drawing.Color.Red;
                    break;
                case GlobalDefinitions.SaveToDatabaseValidationErrorEnum.NoTagsToAddError:
                    kryptonButtonOK.Enabled = false;
                    labelTagForThisDataSetErrorMessage.Visible = true;
                    labelTagForThisDataSetErrorMessage.ForeColor = System.Drawing.Color.Red;
                    break;
                case GlobalDefinitions.SaveToDatabaseValidationErrorEnum.TagNameError:
                    kryptonButtonAdd.Enabled = false;
                    labelTagNameErrorMessage.Visible = true;
                    labelTagNameErrorMessage.ForeColor = System.Drawing.Color.Red;
                    break;
            }

            // Hide the appropriate labels and enable the textbox 
            if (validatedErrorState != GlobalDefinitions.SaveToDatabaseValidationErrorEnum.DataSetNameError)
            {
                labelDataSetErrorMessage.Visible = false;
                labelDataSetErrorMessage.ForeColor = System.Drawing.Color.Black;
            }
            if (validatedErrorState != GlobalDefinitions.SaveToDatabaseValidationErrorEnum.NoTagsToAddError)
            {
                labelTagForThisDataSetErrorMessage.Visible = false;
                labelTagForThisDataSetErrorMessage.ForeColor = System.Drawing.Color.Black;
            }
            // OK is enabled for None and also for TagNameError. A semicolon in the tag box
            // therefore blocks only Add and not saving, since the box text is never part of the
            // saved tags.
            if (validatedErrorState != GlobalDefinitions.SaveToDatabaseValidationErrorEnum.DataSetNameError &&
                 validatedErrorState != GlobalDefinitions.SaveToDatabaseValidationErrorEnum.NoTagsToAddError)
            {
                kryptonButtonOK.Enabled = true;
            }
            if (validatedErrorState != GlobalDefinitions.SaveToDatabaseValidationErrorEnum.TagNameError)
            {
                kryptonButtonAdd.Enabled = true;
                labelTagNameErrorMessage.Visible = false;
                labelTagNameErrorMessage.ForeColor = System.Drawing.Color.Black;
            }

            // Enable/ Disable the Add button for tags
            if (validatedErrorState != GlobalDefinitions.SaveToDatabaseValidationErrorEnum.TagNameError)
            {
                // Add needs typed text after trimming, or at least one selected available tag. For
                // example, '  ' typed with nothing selected leaves Add disabled.
                if (kryptonTextBoxTag.Text.Trim().Length > 0 || kryptonListBoxAvailableTags.SelectedItems.Count > 0)
                {
                    kryptonButtonAdd.Enabled = true;
                }
                else
                {
                    kryptonButtonAdd.Enabled = false;
                }
            }

            // Enable/Disable the button for removing the existing tag of this data set
            if (kryptonListBoxTagsForThisDataSet.SelectedItems.Count > 0)
            {
                // Remove follows the selection in the data set's own tag list only.
                kryptonButtonRemove.Enabled = true;
            }
            else
            {
                kryptonButtonRemove.Enabled = false;
            }
        }
        /// <summary>
        /// Common method to validate all of the input values from the control. This should be called prior to any updates of the configuration file.  This 
        /// is called from the Event handlers and UI such as OK buttons
        /// </summary>
        /// <returns></returns>
        private GlobalDefinitions.SaveToDatabaseValidationErrorEnum ValidateValues()
        {
            // Checks run in a fixed order and the first failure wins; each check sets only its
            // label's text, and HandleControlState decides visibility. An empty box, or a folder
            // path ending in a separator, gives an empty file name here.
            if (Path.GetFileNameWithoutExtension(kryptonTextBoxFile.Text) == string.Empty)
            {
                labelDataSetErrorMessage.Text = "To Enable OK button, please select a file first.";
                return GlobalDefinitions.SaveToDatabaseValidationErrorEnum.DataSetNameError;
            }
            // The folder is compared as an exact string against the two reserved paths, so a
            // difference only in case or a trailing separator does not match.
            string filePath = Path.GetDirectoryName(kryptonTextBoxFile.Text);
            if (filePath == GlobalDefinitions.GetEvroRixDataSetCachePath() ||
                filePath == GlobalDefinitions.GetEvroRixDataSetsPath())
            {
                labelDataSetErrorMessage.Text = "To Enable OK button, please select a different folder since the current folder is Northbay reserved one.";
                return GlobalDefinitions.SaveToDatabaseValidationErrorEnum.DataSetNameError;
            }
            // At least one listed tag is required before OK can be enabled.
            if (kryptonListBoxTagsForThisDataSet.Items.Count == 0)
            {
                labelTagForThisDataSetErrorMessage.Text = "To Enable OK button,\nplease add at least one tag";
                return GlobalDefinitions.SaveToDatabaseValidationErrorEnum.NoTagsToAddError;
            }
            // Only the typed tag is checked for a semicolon, for example 'cost;risk'; tags already
            // listed are not checked.
            if (kryptonTextBoxTag.Text.Trim().Contains(";"))
            {
                labelTagNameErrorMessage.Text = "Tag can't contain \";\"";
                return GlobalDefinitions.SaveToDatabaseValidationErrorEnum.TagNameError;
            }
            else
            {
                return GlobalDefinitions.SaveToDatabaseValidationErrorEnum.None;
            }
        }
        private DataTable GetMainDataSetInfo()
        {
            // With no workspace there is no database engine, so null is returned and callers treat
            // the main table as absent.
            if (ApplicationSpace.Workspace == null)
            {
                return null;
            }

            // Opens the main database file in the cache folder under the fixed main id, reads the
            // whole DataSet table and disconnects at once, so the returned table is a snapshot
            // that later path changes reuse.
            string mainDataSetPath = Path.Combine(GlobalDefinitions.GetEvroRixDataSetCachePath(), Globals.DATABASE_NAME_DATASET);
            string mainDataSetConnectionString = ApplicationSpace.Workspace.DatabaseEngine.CreateConnectionString(mainDataSetPath);
            ApplicationSpace.Workspace.DatabaseEngine.ConnectDatabase(Globals.MAIN_DATASETID, mainDataSetConnectionString);
            DataTable mainDataSetDBInfo = ApplicationSpace.Workspace.DatabaseEngine.GetTableData(Globals.MAIN_DATASETID, "DataSet", "Select * FROM DataSet", null, int.MinValue);
            ApplicationSpace.Workspace.DatabaseEngine.DisconnectDatabase(Globals.MAIN_DATASETID);
            return mainDataSetDBInfo;
        }
        private void FillExistingTagsFromMainDataSetDBInfo()
        {
            // The list is rebuilt from scratch on each call: the global tags first, then each
            // row's keywords merged in by Union, which also drops duplicates. Global 'b','a' plus
            // a row with 'a','c' gives 'a','b','c' after the sort.
            _existingTagsFromMainDataSetDBInfo.Clear();
            _existingTagsFromMainDataSetDBInfo.AddRange(GlobalDefinitions.AvailableTags);

            _mainDataSetDBInfo = GetMainDataSetInfo();
            if (_mainDataSetDBInfo != null)
            {
                foreach (DataRow dataRow in _mainDataSetDBInfo.Rows)
                {
                    // Fill existing tags from current data set
                    Tags tags = JsonConvert.DeserializeObject<Tags>(dataRow["Tags"].ToString());
                    // Each row's Tags column holds a Tags object as JSON; a null result or an
                    // empty keyword list adds nothing.
                    if (tags != null && tags.Keywords.Count > 0)
                    {
                        _existingTagsFromMainDataSetDBInfo = _existingTagsFromMainDataSetDBInfo.Union(tags.Keywords).ToList();
                    }
                }
            }
            _existingTagsFromMainDataSetDBInfo.Sort();
        }
        private void DataSetNameChanged(string dataSetFilePath)
        {
            // Order matters. The info for the path is loaded first, because the available tags,
            // the description and the tag list are filled from it. Control states are set last
            // from the refreshed inputs.
            FillDataSetDBInfo(dataSetFilePath);
            FillExistingTags();
            FillValuesForDataSet();
            HandleControlState();
        }
        private void FillExistingTags()
        {
            if (_curDataSetDBInfo == null)
            {
                return;
            }
            // Copies the shared list so that the current file's own keywords, merged by Union,
            // appear only in this file's choices and do not enter the shared list.
            List<string> tags = new List<string>(_existingTagsFromMainDataSetDBInfo);
            Tags tagsFormJsonString = JsonConvert.DeserializeObject<Tags>(_curDataSetDBInfo.Tags);
            if (tagsFormJsonString != null && tagsFormJsonString.Keywords.Count > 0)
            {
                tags = tags.Union(tagsFormJsonString.Keywords).ToList();
            }
            tags.Sort();
            kryptonListBoxAvailableTags.Items.Clear();
            kryptonListBoxAvailableTags.Items.AddRange(tags.ToArray());
        }
        private void FillValuesForDataSet()
        {
            // Clearing first means a blank path leaves an empty description and tag list.
            kryptonTextBoxDescription.Text = string.Empty;
            kryptonListBoxTagsForThisDataSet.Items.Clear();
            kryptonListBoxAvailableTags.ClearSelected();
            if (_curDataSetDBInfo == null)
            {
                return;
            }
            // For a path with no file yet, FillDataSetDBInfo copied the form's description and
            // tags into the info, so clearing and refilling keeps what the user entered. For an
            // existing file, the stored values replace it.
            kryptonTextBoxDescription.Text = _curDataSetDBInfo.Description;
            kryptonListBoxTagsForThisDataSet.Items.Clear();

            Tags tagsFormJsonString = JsonConvert.DeserializeObject<Tags>(_curDataSetDBInfo.Tags);

            if (tagsFormJsonString != null && tagsFormJsonString.Keywords.Count > 0)
            {
                kryptonListBoxTagsForThisDataSet.Items.AddRange(tagsFormJsonString.Keywords.ToArray());
            }
        }

        private void FillDataSetDBInfo(string dataSetFilePath)
        {
            // The info object is cleared and refilled in place rather than replaced; a blank path
            // leaves it cleared.
            _curDataSetDBInfo.Clear();
            if (string.IsNullOrWhiteSpace(dataSetFilePath))
            {
                return;
            }
            // The id comes from the main table when the path is already known, and is otherwise a
            // fresh Guid. The OK handler deletes under this same id.
            _curDataSetDBInfo.DataSetId = GetDataSetId(dataSetFilePath);
            _curDataSetDBInfo.Name = Path.GetFileNameWithoutExtension(dataSetFilePath);
            _curDataSetDBInfo.ConnectionString = ApplicationSpace.Workspace.DatabaseEngine.CreateConnectionString(dataSetFilePath);
            if (System.IO.File.Exists(dataSetFilePath))
            {
                ApplicationSpace.Workspace.DatabaseEngine.ConnectDatabase(_curDataSetDBInfo.DataSetId, _curDataSetDBInfo.ConnectionString);
                try
                {
                    DataTable dataSetInfo = ApplicationSpace.Workspace.DatabaseEngine.GetTableData(_curDataSetDBInfo.DataSetId, "DataSetInfo", "Select * FROM DataSetInfo", null, int.MinValue);
                    if (dataSetInfo != null)
                    {
                        // Exactly one info row is expected. Any other count throws, and the
                        // exception leaves this method after the disconnect in finally.
                        if (dataSetInfo.Rows.Count != 1)
                        {
                            throw new Exception(string.Format("Invalid DataSetInfo table with {0} rows. It should have only 1 row.",
                                dataSetInfo.Rows.Count));
                        }
                        _curDataSetDBInfo.Description = dataSetInfo.Rows[0]["Description"].ToString();
                        _curDataSetDBInfo.Tags = dataSetInfo.Rows[0]["Tags"].ToString();
                        // TimeStamp is parsed with the invariant culture; text that does not parse
                        // makes DateTime.Parse throw.
                        _curDataSetDBInfo.TimeStamp = DateTime.Parse(dataSetInfo.Rows[0]["TimeStamp"].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        _curDataSetDBInfo.Version = dataSetInfo.Rows[0]["Version"].ToString();
                        _curDataSetDBInfo.FilterConditions = dataSetInfo.Rows[0]["FilterConditions"].ToString();
                    }
                }
                finally
                {
                    // Disconnect runs even if the read above throws, so this data set id is not
                    // left connected.
                    ApplicationSpace.Workspace.DatabaseEngine.DisconnectDatabase(_curDataSetDBInfo.DataSetId);
                }
            }
            else
            {
                // With no file yet, the current form inputs become the info. Tags are written as a
                // Tags object in JSON, or as an empty string when none are listed.
                _curDataSetDBInfo.Description = kryptonTextBoxDescription.Text;
                if (kryptonListBoxTagsForThisDataSet.Items.Count > 0)
                {
                    Tags tags = new Tags();
                    tags.Keywords = kryptonListBoxTagsForThisDataSet.Items.OfType<string>().ToList();
                    _curDataSetDBInfo.Tags = JsonConvert.SerializeObject(tags);
                }
                else
                {
                    _curDataSetDBInfo.Tags = string.Empty;
                }
            }
        }
        private bool SaveDataSetToDB()
        {
            // Every saved field is refreshed from the form and the workspace just before the call,
            // overwriting what was loaded from the file. The timestamp is UTC.
            Cursor.Current = Cursors.WaitCursor;
            bool saved = false;
            try
            {
                _curDataSetDBInfo.Description = kryptonTextBoxDescription.Text.Trim();
                Tags tags = new Tags();
                tags.Keywords = kryptonListBoxTagsForThisDataSet.Items.OfType<string>().ToList();
                _curDataSetDBInfo.Tags = JsonConvert.SerializeObject(tags);
                _curDataSetDBInfo.TimeStamp = DateTime.UtcNow;
                _curDataSetDBInfo.Version = ApplicationSpace.ApplicationInfo.GetVersion();
                _curDataSetDBInfo.FilterConditions = ApplicationSpace.Workspace.TreeViewFilterConditions.ToDatabaseString();
                _curDataSetDBInfo.Calibrations = ApplicationSpace.Workspace.Calibrations.ToDatabaseString();
                ApplicationSpace.Workspace.SaveDataSetToDatabase(_curDataSetDBInfo, ApplicationSpace.Workspace.DataGridDataTable, ApplicationSpace.Workspace.ProjectFindings, ApplicationSpace.Workspace.Categories, kryptonCheckBoxAddToTruePlanningDB.Checked);
                // saved becomes true only if the workspace save returns without throwing. Any
                // exception is shown in a message box and not rethrown, and the cursor is reset
                // afterwards in both cases.
                saved = true;
            }
            catch (Exception ex)
            {
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message, "Save data set failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            Cursor.Current = Cursors.Default;
            return saved;
        }
        private Guid GetDataSetId(string dataSetFilePath)
        {
            // The result is a new Guid unless a main table row's connection string resolves to the
            // same file path. Both sides are lowercased, so 'C:\Data\X.tpds' matches
            // 'c:\data\x.tpds', and the first matching row wins.
            Guid dataSetId = Guid.NewGuid(); // Default for new dataset

            if (_mainDataSetDBInfo == null)
            {
                // If for some reason the Main DB is not found, default to a new data set id.  Should never happen outside of testing.
                return dataSetId;
            }
            foreach (DataRow dataRow in _mainDataSetDBInfo.Rows)
            {
                string connectionString = dataRow["ConnectionString"].ToString(); ;
                if (ApplicationSpace.Workspace.DatabaseEngine.GetFilePath(connectionString).ToLower() == dataSetFilePath.ToLower())
                {
                    //This is an existing dataset
                    dataSetId = Guid.Parse(dataRow["DataSetId"].ToString());
                    break;
                }
            }
            return dataSetId;
        }

        #endregion

        /// <summary>
        /// Clean up the resources when the form is closed.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // Only the designer components container is disposed here; the base form disposes its
            // own child controls.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Designer Code
        /// <summary>
        /// Both list boxes use MultiSimple selection, where each click toggles one item, which is
        /// why Add and Remove read the SelectedItems and SelectedIndices collections. The event
        /// wiring below connects the controls to the handlers above.
        /// </summary>
        private void InitializeComponent()
        {
            this.kryptonLabelDescription = new Krypton.Toolkit.KryptonLabel();
            this.kryptonTextBoxDescription = new Krypton.Toolkit.KryptonTextBox();
            this.kryptonLabelAvailableTags = new Krypton.Toolkit.KryptonLabel();
            this.kryptonButtonAdd = new Krypton.Toolkit.KryptonButton();
            this.kryptonButtonRemove = new Krypton.Toolkit.KryptonButton();
            this.kryptonListBoxAvailableTags = new Krypton.Toolkit.KryptonListBox();
            this.kryptonTextBoxTag = new Krypton.Toolkit.KryptonTextBox();
            this.kryptonListBoxTagsForThisDataSet = new Krypton.Toolkit.KryptonListBox();
            this.kryptonButtonOK = new Krypton.Toolkit.KryptonButton();
            this.kryptonButtonCancel = new Krypton.Toolkit.KryptonButton();
            this.kryptonLabelTagsForThisDataSet = new Krypton.Toolkit.KryptonLabel();
            this.labelDataSetErrorMessage = new System.Windows.Forms.Label();
            this.labelTagForThisDataSetErrorMessage = new System.Windows.Forms.Label();
            this.labelTagNameErrorMessage = new System.Windows.Forms.Label();
            this.kryptonLabelFile = new Krypton.Toolkit.KryptonLabel();
            this.kryptonTextBoxFile = new Krypton.Toolkit.KryptonTextBox();
            this.kryptonButtonBrowse = new Krypton.Toolkit.KryptonButton();
            this.kryptonCheckBoxAddToTruePlanningDB = new Krypton.Toolkit.KryptonCheckBox();
            this.SuspendLayout();
            // 
            // kryptonLabelDescription
            // 
            this.kryptonLabelDescription.Location = new System.Drawing.Point(15, 82);
            this.kryptonLabelDescription.Name = "kryptonLabelDescription";
            this.kryptonLabelDescription.Size = new System.Drawing.Size(75, 20);
            this.kryptonLabelDescription.TabIndex = 2;
            this.kryptonLabelDescription.Values.Text = "Description:";
            // 
            // kryptonTextBoxDescription
            // 
            this.kryptonTextBoxDescription.Location = new System.Drawing.Point(97, 82);
            this.kryptonTextBoxDescription.Multiline = true;
            this.kryptonTextBoxDescription.Name = "kryptonTextBoxDescription";
            this.kryptonTextBoxDescription.Size = new System.Drawing.Size(351, 87);
            this.kryptonTextBoxDescription.TabIndex = 3;
            // 
            // kryptonLabelAvailableTags
            // 
            this.kryptonLabelAvailableTags.Location = new System.Drawing.Point(15, 190);
            this.kryptonLabelAvailableTags.Name = "kryptonLabelAvailableTags";
            this.kryptonLabelAvailableTags.Size = new System.Drawing.Size(91, 20);
            this.kryptonLabelAvailableTags.TabIndex = 4;
            this.kryptonLabelAvailableTags.Values.Text = "Available Tags:";
            // 
            // kryptonButtonAdd
            // 
            this.kryptonButtonAdd.Location = new System.Drawing.Point(162, 219);
            this.kryptonButtonAdd.Name = "kryptonButtonAdd";
            this.kryptonButtonAdd.Size = new System.Drawing.Size(59, 25);
            this.kryptonButtonAdd.TabIndex = 6;
            this.kryptonButtonAdd.Values.Text = "Add";
            this.kryptonButtonAdd.Click += new System.EventHandler(this.kryptonButtonAdd_Click);
            // 
            // kryptonButtonRemove
            // 
            this.kryptonButtonRemove.Location = new System.Drawing.Point(389, 219);
            this.kryptonButtonRemove.Name = "kryptonButtonRemove";
            this.kryptonButtonRemove.Size = new System.Drawing.Size(59, 25);
            this.kryptonButtonRemove.TabIndex = 7;
            this.kryptonButtonRemove.Values.Text = "Remove";
            this.kryptonButtonRemove.Click += new System.EventHandler(this.kryptonButtonRemove_Click);
            // 
            // kryptonListBoxAvailableTags
            // 
            this.kryptonListBoxAvailableTags.Location = new System.Drawing.Point(15, 219);
            this.kryptonListBoxAvailableTags.Name = "kryptonListBoxAvailableTags";
            this.kryptonListBoxAvailableTags.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.kryptonListBoxAvailableTags.Size = new System.Drawing.Size(135, 157);
            this.kryptonListBoxAvailableTags.TabIndex = 8;
            this.kryptonListBoxAvailableTags.SelectedIndexChanged += new System.EventHandler(this.kryptonListBoxAvailableTags_SelectedIndexChanged);
            // 
            // kryptonTextBoxTag
            // 
            this.kryptonTextBoxTag.Location = new System.Drawing.Point(15, 393);
            this.kryptonTextBoxTag.Name = "kryptonTextBoxTag";
            this.kryptonTextBoxTag.Size = new System.Drawing.Size(135, 23);
            this.kryptonTextBoxTag.TabIndex = 9;
            this.kryptonTextBoxTag.TextChanged += new System.EventHandler(this.kryptonTextBoxTag_TextChanged);
            // 
            // kryptonListBoxTagsForThisDataSet
            // 
            this.kryptonListBoxTagsForThisDataSet.Location = new System.Drawing.Point(241, 219);
            this.kryptonListBoxTagsForThisDataSet.Name = "kryptonListBoxTagsForThisDataSet";
            this.kryptonListBoxTagsForThisDataSet.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.kryptonListBoxTagsForThisDataSet.Size = new System.Drawing.Size(135, 115);
            this.kryptonListBoxTagsForThisDataSet.TabIndex = 10;
            this.kryptonListBoxTagsForThisDataSet.SelectedIndexChanged += new System.EventHandler(this.kryptonListBoxTagsForThisDataSet_SelectedIndexChanged);
            // 
            // kryptonButtonOK
            // 
            this.kryptonButtonOK.Location = new System.Drawing.Point(313, 422);
            this.kryptonButtonOK.Name = "kryptonButtonOK";
            this.kryptonButtonOK.Size = new System.Drawing.Size(59, 25);
            this.kryptonButtonOK.TabIndex = 11;
            this.kryptonButtonOK.Values.Text = "OK";
            this.kryptonButtonOK.Click += new System.EventHandler(this.kryptonButtonOK_Click);
            // 
            // kryptonButtonCancel
            // 
            this.kryptonButtonCancel.Location = new System.Drawing.Point(389, 422);
            this.kryptonButtonCancel.Name = "kryptonButtonCancel";
            this.kryptonButtonCancel.Size = new System.Drawing.Size(59, 25);
            this.kryptonButtonCancel.TabIndex = 12;
            this.kryptonButtonCancel.Values.Text = "Cancel";
            this.kryptonButtonCancel.Click += new System.EventHandler(this.kryptonButtonCancel_Click);
            // 
            // kryptonLabelTagsForThisDataSet
            // 
            this.kryptonLabelTagsForThisDataSet.Location = new System.Drawing.Point(241, 190);
            this.kryptonLabelTagsForThisDataSet.Name = "kryptonLabelTagsForThisDataSet";
            this.kryptonLabelTagsForThisDataSet.Size = new System.Drawing.Size(127, 20);
            this.kryptonLabelTagsForThisDataSet.TabIndex = 14;
            this.kryptonLabelTagsForThisDataSet.Values.Text = "Tags for this data set:";
            // 
            // labelDataSetErrorMessage
            // 
            this.labelDataSetErrorMessage.AutoSize = true;
            this.labelDataSetErrorMessage.Location = new System.Drawing.Point(94, 46);
            this.labelDataSetErrorMessage.Name = "labelDataSetErrorMessage";
            this.labelDataSetErrorMessage.Size = new System.Drawing.Size(75, 13);
            this.labelDataSetErrorMessage.TabIndex = 17;
            this.labelDataSetErrorMessage.Text = "Error Message";
            // 
            // labelTagForThisDataSetErrorMessage
            // 
            this.labelTagForThisDataSetErrorMessage.AutoSize = true;
            this.labelTagForThisDataSetErrorMessage.Location = new System.Drawing.Point(238, 337);
            this.labelTagForThisDataSetErrorMessage.Name = "labelTagForThisDataSetErrorMessage";
            this.labelTagForThisDataSetErrorMessage.Size = new System.Drawing.Size(75, 13);
            this.labelTagForThisDataSetErrorMessage.TabIndex = 18;
            this.labelTagForThisDataSetErrorMessage.Text = "Error Message";
            // 
            // labelTagNameErrorMessage
            // 
            this.labelTagNameErrorMessage.AutoSize = true;
            this.labelTagNameErrorMessage.Location = new System.Drawing.Point(12, 419);
            this.labelTagNameErrorMessage.Name = "labelTagNameErrorMessage";
            this.labelTagNameErrorMessage.Size = new System.Drawing.Size(75, 13);
            this.labelTagNameErrorMessage.TabIndex = 19;
            this.labelTagNameErrorMessage.Text = "Error Message";
            // 
            // kryptonLabelFile
            // 
            this.kryptonLabelFile.Location = new System.Drawing.Point(15, 21);
            this.kryptonLabelFile.Name = "kryptonLabelFile";
            this.kryptonLabelFile.Size = new System.Drawing.Size(32, 20);
            this.kryptonLabelFile.TabIndex = 20;
            this.kryptonLabelFile.Values.Text = "File:";
            // 
            // kryptonTextBoxFile
            // 
            this.kryptonTextBoxFile.Location = new System.Drawing.Point(97, 20);
            this.kryptonTextBoxFile.Name = "kryptonTextBoxFile";
            this.kryptonTextBoxFile.ReadOnly = true;
            this.kryptonTextBoxFile.Size = new System.Drawing.Size(279, 23);
            this.kryptonTextBoxFile.TabIndex = 21;
            this.kryptonTextBoxFile.TextChanged += new System.EventHandler(this.kryptonTextBoxFile_TextChanged);
            // 
            // kryptonButtonBrowse
            // 
            this.kryptonButtonBrowse.Location = new System.Drawing.Point(389, 20);
            this.kryptonButtonBrowse.Name = "kryptonButtonBrowse";
            this.kryptonButtonBrowse.Size = new System.Drawing.Size(59, 25);
            this.kryptonButtonBrowse.TabIndex = 22;
            this.kryptonButtonBrowse.Values.Text = "Browse...";
            this.kryptonButtonBrowse.Click += new System.EventHandler(this.kryptonButtonBrowse_Click);
            // 
            // kryptonCheckBoxAddToTruePlanningDB
            // 
            this.kryptonCheckBoxAddToTruePlanningDB.Location = new System.Drawing.Point(241, 374);
            this.kryptonCheckBoxAddToTruePlanningDB.Name = "kryptonCheckBoxAddToTruePlanningDB";
            this.kryptonCheckBoxAddToTruePlanningDB.Size = new System.Drawing.Size(155, 20);
            this.kryptonCheckBoxAddToTruePlanningDB.TabIndex = 23;
            this.kryptonCheckBoxAddToTruePlanningDB.Values.Text = "Add to TruePlanning DB";
            // 
            // SaveDataSetForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(462, 458);
            this.Controls.Add(this.kryptonCheckBoxAddToTruePlanningDB);
            this.Controls.Add(this.kryptonButtonBrowse);
            this.Controls.Add(this.kryptonTextBoxFile);
            this.Controls.Add(this.kryptonLabelFile);
            this.Controls.Add(this.labelTagNameErrorMessage);
            this.Controls.Add(this.labelTagForThisDataSetErrorMessage);
            this.Controls.Add(this.labelDataSetErrorMessage);
            this.Controls.Add(this.kryptonLabelTagsForThisDataSet);
            this.Controls.Add(this.kryptonButtonCancel);
            this.Controls.Add(this.kryptonButtonOK);
            this.Controls.Add(this.kryptonListBoxTagsForThisDataSet);
            this.Controls.Add(this.kryptonTextBoxTag);
            this.Controls.Add(this.kryptonListBoxAvailableTags);
            this.Controls.Add(this.kryptonButtonRemove);
            this.Controls.Add(this.kryptonButtonAdd);
            this.Controls.Add(this.kryptonLabelAvailableTags);
            this.Controls.Add(this.kryptonTextBoxDescription);
            this.Controls.Add(this.kryptonLabelDescription);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "SaveDataSetForm";
            this.Text = "Save DataSet";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
