/*
 * Lets the user pick a project file as the report's data source and choose one of its mappings,
 * then commits that choice to the shared ReportConfiguration. Browsing fills the application-wide
 * open-file dialog, and assigning OpenFileDialogResult triggers FileSelected, which opens the
 * project through the DataEngine, records its id and reloads the mapping list. The controls are
 * enabled only once a real data source is shown. OK copies the control values back into the
 * configuration and fills the CER, Cancel closes any project opened here, and both report their
 * outcome through a main window property before closing.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using TrueBOE.Model;

namespace TrueBOE.Views
{
    public partial class DataSourceView : Window
    {
        /// <summary>
        /// Id returned by DataEngine.OpenProject for a project opened in this window; it stays
        /// empty until an open succeeds, and UpdateDataSource and Cancel_Click both rely on empty
        /// meaning no new project.
        /// </summary>
        private string _projectId;
        /// <summary>
        /// File name without its folder of the last project opened here; Cancel_Click clears it
        /// again.
        /// </summary>
        private string _projectFileName;
        private ReportConfiguration _reportConfiguration;
        private DataEngine _dataEngine;
        private MainWindow _mainWindow;

        private bool? _openFileDialogResult;

        public string ProjectFileName { get { return _projectFileName; } set { _projectFileName = value; } }

        /// <summary>
        /// Setting this to true loads the file named in the shared dialog only when a name is
        /// present and differs from the one already shown, so picking the same file again does
        /// nothing; false or null are just stored.
        /// </summary>
        public bool? OpenFileDialogResult
        {
            get { return _openFileDialogResult; }
            set
            {
                _openFileDialogResult = value;
                if (_openFileDialogResult == true
                    && Global.TrueBOEOpenFileDialog.FileName.Length > 0
                    && Global.TrueBOEOpenFileDialog.FileName != DataSourceControl.Text)
                {
                    FileSelected();
                }
            }
        }

        /// <summary>
        /// Hands out the application-wide dialog instance, so settings made in BrowseControl_Click
        /// are visible to whoever calls this.
        /// </summary>
        public TrueBOEOpenFileDialog GetOpenFileDialog()
        {
            return Global.TrueBOEOpenFileDialog;
        }

        public DataSourceView(DataEngine dataEngine, ReportConfiguration reportConfiguration, MainWindow mainWindow)
        {
            this.InitializeComponent();
            _projectId = string.Empty;
            _projectFileName = string.Empty;

            //Get the data engine.
            _dataEngine = dataEngine;
            _reportConfiguration = reportConfiguration;
            _mainWindow = mainWindow;

            // Controls must be filled before EnableDisableControls runs, because it reads the text
            // SetControlValues writes.
            SetControlValues();
            EnableDisableControls();
        }

        private void SetControlValues()
        {
            // An empty data source shows the prompt text, which then acts as the marker for
            // nothing chosen in EnableDisableControls.
            if (_reportConfiguration.DataSource == string.Empty)
            {
                DataSourceControl.Text = NameDefinition.PromptSelectDataSource;
            }
            else
            {
                DataSourceControl.Text = _reportConfiguration.DataSource;
            }

            Error.Text = string.Empty;

            SetMappingControlValues(_reportConfiguration.MappingNames, _reportConfiguration.SelectMappingName);
        }

        private void EnableDisableControls()
        {
            // OK and the mapping list stay disabled while the prompt is shown, so UpdateDataSource
            // never stores the prompt as a data source.
            if (DataSourceControl.Text == NameDefinition.PromptSelectDataSource)
            {
                OK.IsEnabled = false;
                MappingControl.IsEnabled = false;
            }
            else
            {
                OK.IsEnabled = true;
                MappingControl.IsEnabled = true;
            }

            // The error label is visible only while Error.Text holds a message.
            if (Error.Text == string.Empty)
            {
                Error.Visibility = Visibility.Hidden;
            }
            else
            {
                Error.Visibility = Visibility.Visible;
            }
        }

        private void UpdateMappingNames()
        {
            // Keeps the previously selected mapping name as the default, so it stays selected if
            // the new project has a mapping of the same name.
            List<string> mappingNames = _dataEngine.GetMappingNames(_projectId);
            SetMappingControlValues(mappingNames, _reportConfiguration.SelectMappingName);
        }

        private void UpdateDataSource()
        {
            // Other open projects are dropped before the configuration is rebuilt so the engine
            // holds just the chosen project.
            // With no newly chosen project, the current data source and its project stay as they are.
            if (_projectId != string.Empty)
            {
                _dataEngine.CloseAllProjectsButThisOne(_projectId);
            }

            // User configuration (when a new project was chosen) and the old mapping list are
            // cleared first; anything kept here would belong to the previous data source.
            if (_projectId != string.Empty)
            {
                _reportConfiguration.UserConfiguration.Clear();
            }
            _reportConfiguration.MappingNames.Clear();
            _reportConfiguration.SelectMappingName = string.Empty;
            _reportConfiguration.DataSource = DataSourceControl.Text;
            // Every combo entry except the prompt is copied, so MappingNames ends up holding the
            // project's mappings in displayed order.
            foreach (var mappingName in MappingControl.Items)
            {
                if (mappingName.ToString() != NameDefinition.PromptSelectMapping)
                {
                    _reportConfiguration.MappingNames.Add(mappingName.ToString());
                }
            }
            // If the prompt or nothing is selected, SelectMappingName stays empty and FillCER
            // receives an empty name.
            if (MappingControl.SelectedItem != null
                && MappingControl.SelectedItem.ToString() != NameDefinition.PromptSelectMapping)
            {
                _reportConfiguration.SelectMappingName = MappingControl.SelectedItem.ToString();
            }

            //Fill the CER.
            _dataEngine.FillCER(_reportConfiguration.SelectMappingName);
        }

        /// <summary>
        /// Rebuilds the combo as the prompt at index 0 followed by the mappings, selecting the last
        /// entry equal to defaultMappingName or else the prompt. Example: mappings A and B with
        /// default B give items prompt, A, B and SelectedIndex 2; with default C the index stays 0.
        /// </summary>
        private void SetMappingControlValues(List<string> mappingNames, string defaultMappingName)
        {
            //Clear the current values.
            MappingControl.Items.Clear();

            //If no mappings then nothing more to do.
            if (mappingNames == null || mappingNames.Count == 0)
            {
                // A null or empty list leaves the combo completely empty, without even the prompt.
                return;
            }

            //Add the prompt to the control.
            int selectedIndex = MappingControl.Items.Add(NameDefinition.PromptSelectMapping);

            //Add the mappings.
            foreach (var mappingName in mappingNames) 
            {
                int index = MappingControl.Items.Add(mappingName);
                
                if (mappingName == defaultMappingName)
                {
                    selectedIndex = index;
                }
            }

            //Set the selected mapping.
            MappingControl.SelectedIndex = selectedIndex;
        }

#region Event Handlers
        private void BrowseControl_Click(object sender, RoutedEventArgs e)
        {
            // Reset first so filters or names left by other users of the shared dialog do not
            // carry over.
            Global.TrueBOEOpenFileDialog.Reset();

            //Find a project file.
            Global.TrueBOEOpenFileDialog.FileName = NameDefinition.FileNameUntitled + NameDefinition.ExtensionTPPRJ;

            //Example: Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*";
            Global.TrueBOEOpenFileDialog.Filter = 
                NameDefinition.ExtensionTPPROJECTFILES + "|*" + NameDefinition.ExtensionTPPRJ + "|"
                + NameDefinition.ExtensionTPTEMPLATEFILES + "|*" + NameDefinition.ExtensionTPPRT + "|"
                + NameDefinition.ExtensionALLFILES + " (*.*)|*.*";

            Global.TrueBOEOpenFileDialog.CheckFileExists = true;

            // The dialog is shown only when TrueBOE is the application owner; otherwise no result
            // is assigned and nothing loads.
            if (Global.ApplicationOwner == Global.ApplicationOwnerEnum.TrueBOE)
            {
                Global.TrueBOEOpenFileDialog.ShowDialog();
                OpenFileDialogResult = Global.TrueBOEOpenFileDialog.OpenFileDialogResult;
            }
        }

        private void FileSelected()
        {
            // The finally block restores the cursor and re-evaluates the controls even if
            // OpenProject throws.
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;

            try
            {
                DataSourceControl.Text = Global.TrueBOEOpenFileDialog.FileName;

                //Load and verify the project.
                Tuple<string, string> result = _dataEngine.OpenProject(DataSourceControl.Text);
                // OpenProject returns an id and a message; an empty id means failure.
                if (result.Item1 != string.Empty)
                {
                    _projectId = result.Item1;
                    _projectFileName = System.IO.Path.GetFileName(DataSourceControl.Text);
                    Error.Text = string.Empty;
                    Error.ToolTip = string.Empty;
                    UpdateMappingNames();
                }
                else
                {
                    // On failure the message goes to the error text and tooltip, and restoring the
                    // prompt disables OK.
                    Error.Text = NameDefinition.ErrorCantOpenProject + " " + result.Item2;
                    Error.ToolTip = result.Item2;
                    DataSourceControl.Text = NameDefinition.PromptSelectDataSource;
                }
            }
            finally
            {
                System.Windows.Input.Mouse.OverrideCursor = null;

                EnableDisableControls();
            }
        }

        private void OK_Click(object sender, RoutedEventArgs e)
        {
            // The configuration is written back before success is reported, so the main window
            // sees the new data source.
            UpdateDataSource();
            _mainWindow.DataSourceViewResult = true;
            Close();
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            //Close the project.
            _dataEngine.CloseProject(_projectId);
            _projectFileName = string.Empty;

            _mainWindow.DataSourceViewResult = false;
            Close();
        }
#endregion
    }
}
