using System;
using System.Windows.Forms;

namespace TruePlannerPlugIn
{
    /// <summary>
    /// The project wizard: SOURCE picks a project file or a connection, PROJECT a project on that
    /// connection, VARS how the variables are laid out. OK hands back Login and ProjectRecord; the
    /// layout goes into the settings.
    /// </summary>
    public class ImportWizardForm : Form
    {
        private readonly LANVEMEXPlugInSettings _settings;
        private readonly TruePlanner _truePlanner;
        private Step _step;

        private readonly RadioButton fileRadioButton = new RadioButton { Text = "Project file", AutoSize = true };
        private readonly TextBox fileTextBox = new TextBox { Width = 300 };
        private readonly RadioButton connectionRadioButton = new RadioButton { Text = "Connection", AutoSize = true };
        private readonly ComboBox connectionComboBox = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 300 };
        private readonly ListBox projectListBox = new ListBox { Width = 300, Height = 150 };
        private readonly RadioButton flatRadioButton = new RadioButton { Text = "Flat", AutoSize = true };
        private readonly RadioButton pbsRadioButton = new RadioButton { Text = "PBS", AutoSize = true };
        private readonly Panel[] _pages = { new FlowLayoutPanel(), new FlowLayoutPanel(), new FlowLayoutPanel() };
        private readonly Button backButton = new Button { Text = "< Back" };
        private readonly Button nextButton = new Button { Text = "Next >" };

        public Login Login { get; private set; }
        public ProjectRecord ProjectRecord { get; private set; }

        public ImportWizardForm(LANVEMEXPlugInSettings settings, TruePlanner truePlanner, Step initialStep)
        {
            _settings = settings;
            _truePlanner = truePlanner;
            Login = new Login(settings.Login);
            ProjectRecord = new ProjectRecord(settings.ProjectRecord);
            Text = "Select Project";
            Width = 360;
            Height = 300;

            connectionComboBox.Items.AddRange(_truePlanner.GetConnectionNameList().ToArray());
            bool server = Login.ConnectionName != "";
            connectionRadioButton.Checked = server;
            fileRadioButton.Checked = !server;
            if (server)
                connectionComboBox.SelectedItem = Login.ConnectionName;
            else
                fileTextBox.Text = ProjectRecord.ProjectName;
            var browseButton = new Button { Text = "..." };
            browseButton.Click += (s, e) => browse();
            _pages[0].Controls.AddRange(new Control[] { fileRadioButton, fileTextBox, browseButton, connectionRadioButton, connectionComboBox });
            _pages[1].Controls.Add(projectListBox);
            flatRadioButton.Checked = settings.VariableStructure == Globals.VariableStructure.FLAT;
            pbsRadioButton.Checked = !flatRadioButton.Checked;
            _pages[2].Controls.AddRange(new Control[] { flatRadioButton, pbsRadioButton });

            var cancelButton = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32, FlowDirection = FlowDirection.RightToLeft };
            buttons.Controls.AddRange(new Control[] { cancelButton, nextButton, backButton });
            backButton.Click += (s, e) => back();
            nextButton.Click += (s, e) =>
            {
                try { next(); }
                catch (Exception ex) { MessageBox.Show(this, ex.Message); }
            };
            CancelButton = cancelButton;
            foreach (Panel page in _pages)
                page.Dock = DockStyle.Fill;
            Controls.AddRange(_pages);
            Controls.Add(buttons);
            show(initialStep);
        }

        private void browse()
        {
            using (var dialog = new OpenFileDialog())
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    fileTextBox.Text = dialog.FileName;
                    fileRadioButton.Checked = true;
                }
            }
        }

        private void show(Step step)
        {
            _step = step;
            for (int i = 0; i < _pages.Length; i++)
                _pages[i].Visible = i == (int)step;
            backButton.Enabled = step != Step.SOURCE;
            nextButton.Text = step == Step.VARS ? "Finish" : "Next >";
        }

        private void back()
        {
            show(_step == Step.VARS && fileRadioButton.Checked ? Step.SOURCE : _step - 1);
        }

        /// <summary>Checks the page and moves on; the last page closes the wizard with OK.</summary>
        public void next()
        {
            switch (_step)
            {
                case Step.SOURCE:
                    if (fileRadioButton.Checked)
                    {
                        if (!System.IO.File.Exists(fileTextBox.Text))
                            throw new Exception("Project file doesn't exist: " + fileTextBox.Text);
                        Login.Clear();
                        ProjectRecord.ProjectName = fileTextBox.Text;
                        ProjectRecord.Owner = "";
                        show(Step.VARS);
                    }
                    else
                    {
                        if (connectionComboBox.SelectedItem == null)
                            throw new Exception("Select a connection");
                        Login.ConnectionName = (string)connectionComboBox.SelectedItem;
                        projectListBox.Items.Clear();
                        foreach (TrueProject project in _truePlanner.getProjectList(Login))
                        {
                            projectListBox.Items.Add(project);
                            if (project.name == ProjectRecord.ProjectName && project.owner == ProjectRecord.Owner)
                                projectListBox.SelectedItem = project;
                        }
                        show(Step.PROJECT);
                    }
                    break;
                case Step.PROJECT:
                    var selected = projectListBox.SelectedItem as TrueProject;
                    if (selected == null)
                        throw new Exception("Select a project");
                    ProjectRecord.ProjectName = selected.name;
                    ProjectRecord.Owner = selected.owner;
                    show(Step.VARS);
                    break;
                default:
                    _settings.VariableStructure = pbsRadioButton.Checked ? Globals.VariableStructure.PBS : Globals.VariableStructure.FLAT;
                    DialogResult = DialogResult.OK;
                    break;
            }
        }
    }
}
