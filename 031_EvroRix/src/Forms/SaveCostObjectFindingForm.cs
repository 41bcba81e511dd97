/*
 * Drives a modal dialog for saving a cost-object finding: it shows the finding's name and
 * description as editable fields and its content's column, method, type and value as read-only
 * fields. Callers set Finding, FindingContent and FindingActionEnum, then call ShowDialog, which
 * fills the controls and shows the form only when the application owner is EvroRix and the project
 * is in Search mode. Every name or column change and every overwrite toggle goes through
 * HandleControlState, which revalidates both names against the workspace, sets the error labels
 * and enables OK. Pressing OK writes the edited name and description back into the shared Finding,
 * recomputes the content's range compliance, and raises OnSaveFindingFormButtonClicked.
 */
using Krypton.Toolkit;
using Serilog;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace EvroRix.Forms
{
    public class SaveCostObjectFindingForm : KryptonForm
    {
        /// <summary>
        /// Signature for the event raised after a confirmed OK; the arguments are always this form
        /// and EventArgs.Empty.
        /// </summary>
        public delegate void SaveFindingFormButtonClickedEventHandler(object sender, EventArgs e);

        /// <summary>
        /// Raised only from the DialogResult setter, and only when the value set is OK, so a Cancel
        /// click never fires it.
        /// </summary>
        public event SaveFindingFormButtonClickedEventHandler OnSaveFindingFormButtonClicked;

        /// <summary>
        /// Shared with the caller, not copied: UpdateFindingAndFindingContent changes this object's
        /// compliance state in place.
        /// </summary>
        private FindingContent m_findingContent;
        /// <summary>
        /// The caller's finding object; OK overwrites its Name and Description with the text box
        /// contents.
        /// </summary>
        private Finding m_finding;
        /// <summary>
        /// Backing value for the DialogResult property that hides the base Form one; ShowDialog and
        /// SetDefaultValues write it directly so the event does not fire.
        /// </summary>
        private DialogResult m_dr;
        /// <summary>
        /// Chooses the window title, whether name and description can be edited, and whether a
        /// duplicate column in another content can be overwritten.
        /// </summary>
        private GlobalDefinitions.FindingActionEnum m_findingActionEnum;
        private GlobalDefinitions.ApplicationControls m_currentControl = GlobalDefinitions.ApplicationControls.Undefined;
        /// <summary>
        /// When true, both validators report no error, so OK depends only on nothing else being
        /// flagged.
        /// </summary>
        private bool m_skipValidation;
        private IContainer components;
        private KryptonButton kryptonButtonCancel;
        private KryptonButton kryptonButtonOK;
        private TextBox textBoxFindingName;
        private KryptonLabel kryptonLabelFindingName;
        private TextBox textBoxFindingDescription;
        private KryptonLabel kryptonLabelFindingDecription;
        private KryptonCheckBox kryptonCheckBoxOverwrite;
        private Label kryptonLabelNameErrorMessage;
        private KryptonLabel kryptonLabelMethod;
        private KryptonLabel kryptonLabelType;
        private TextBox textBoxFindingContentMethod;
        private TextBox textBoxFindingContentType;
        private KryptonLabel kryptonLabelValue;
        private TextBox textBoxFindingContentValue;
        private Label kryptonLabelColumnErrorMessage;
        private KryptonLabel kryptonLabelFindingContentColumn;
        private TextBox textBoxFindingContentColumn;
        private GroupBox groupBoxData;
        private GroupBox groupBoxFinding;

        /// <summary>
        /// Controls are created by InitializeComponent before SetDefaultValues runs, because the
        /// reset writes to them.
        /// </summary>
        public SaveCostObjectFindingForm()
        {
            this.Icon = Properties.Resources.MainIcon;
            InitializeComponent();
            SetDefaultValues();
        }

        public FindingContent FindingContent
        {
            get { return m_findingContent; }
            set { m_findingContent = value; }
        }

        public Finding Finding
        {
            get { return m_finding; }
            set { m_finding = value; }
        }

        /// <summary>
        /// Setting OK here notifies subscribers before the form closes; setting any other value
        /// only stores it.
        /// </summary>
        public DialogResult DialogResult
        {
            get { return m_dr; }
            private set
            {
                m_dr = value;
                if (OnSaveFindingFormButtonClicked != null && m_dr == DialogResult.OK)
                {
                    OnSaveFindingFormButtonClicked(this, EventArgs.Empty);
                }
            }
        }

        public GlobalDefinitions.FindingActionEnum FindingActionEnum
        {
            get { return m_findingActionEnum; }
            set { m_findingActionEnum = value; }
        }

        public GlobalDefinitions.ApplicationControls CurrentControl
        {
            get { return m_currentControl; }
            set { m_currentControl = value; }
        }

        public bool SkipValidation
        {
            get { return m_skipValidation; }
            set { m_skipValidation = value; }
        }

        /// <summary>
        /// Hides Form.ShowDialog and returns nothing; the outcome is read afterward from
        /// DialogResult. Initialize runs in every mode, but the form is shown modally only in
        /// EvroRix Search mode.
        /// </summary>
        public new void ShowDialog()
        {
            Initialize();

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix && ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search)
            {
                // Stored in the field, not through the property, so this assignment does not raise
                // the event a second time after OK.
                m_dr = base.ShowDialog();
            }
        }

        /// <summary>
        /// Resets every field and control, and drops the references to the caller's finding and
        /// content. Clearing the name and column boxes raises TextChanged, but m_finding is already
        /// null then, so both validators report no error.
        /// </summary>
        public void SetDefaultValues()
        {
            m_dr = DialogResult.None;
            m_findingActionEnum = GlobalDefinitions.FindingActionEnum.Create;
            m_currentControl = GlobalDefinitions.ApplicationControls.Undefined;
            m_findingContent = null;
            m_finding = null;
            textBoxFindingName.Text = string.Empty;
            textBoxFindingDescription.Text = string.Empty;
            textBoxFindingContentColumn.Text = string.Empty;
            textBoxFindingContentMethod.Text = string.Empty;
            textBoxFindingContentType.Text = string.Empty;
            textBoxFindingContentValue.Text = string.Empty;
            kryptonCheckBoxOverwrite.Checked = false;
            // Stays disabled until HandleControlState finds a duplicate column that may be
            // overwritten.
            kryptonCheckBoxOverwrite.Enabled = false;
            kryptonLabelNameErrorMessage.Text = string.Empty;
            kryptonLabelColumnErrorMessage.Text = string.Empty;
            m_skipValidation = false;
        }

        public TextBox GetFindingNameTextBox()
        {
            return textBoxFindingName;
        }

        public TextBox GetFindingContentColumnTextBox()
        {
            return textBoxFindingContentColumn;
        }

        public TextBox GetFindingContentValueTextBox()
        {
            return textBoxFindingContentValue;
        }

        public TextBox GetFindingContentMethodTextBox()
        {
            return textBoxFindingContentMethod;
        }

        public TextBox GetFindingContentTypeTextBox()
        {
            return textBoxFindingContentType;
        }

        public TextBox GetFindingDescriptionTextBox()
        {
            return textBoxFindingDescription;
        }

        public KryptonButton GetOKButton()
        {
            return kryptonButtonOK;
        }

        public KryptonCheckBox GetOverwriteCheckBox()
        {
            return kryptonCheckBoxOverwrite;
        }

        public Label GetNameErrorLabel()
        {
            return kryptonLabelNameErrorMessage;
        }

        public Label GetColumnErrorLabel()
        {
            return kryptonLabelColumnErrorMessage;
        }

        /// <summary>
        /// Requires Finding and FindingContent to be set and FindingContent.Value to hold a value;
        /// otherwise reading Value.Value throws. Name and description are enabled first so that a
        /// Replace dialog does not leave them locked for a later Create or Edit.
        /// </summary>
        private void Initialize()
        {
            textBoxFindingName.Enabled = true;
            textBoxFindingDescription.Enabled = true;

            if (m_findingActionEnum == GlobalDefinitions.FindingActionEnum.Create)
            {
                this.Text = "Create Finding";
            }
            else if (m_findingActionEnum == GlobalDefinitions.FindingActionEnum.Edit)
            {
                this.Text = "Edit Finding Data";
            }
            else if (m_findingActionEnum == GlobalDefinitions.FindingActionEnum.Replace)
            {
                this.Text = "Replace Finding Data";
                textBoxFindingName.Enabled = false;
                textBoxFindingDescription.Enabled = false;
            }

            textBoxFindingName.Text = m_finding.Name;
            textBoxFindingName.Focus();
            textBoxFindingContentColumn.Text = m_findingContent.ColumnName;

            // Curve-fit values are shown with the configured decimal style in the current culture.
            // Every other method uses the round-trip "R" format, so for example 0.1 + 0.2 shows as
            // 0.30000000000000004.
            if (m_findingContent.Method == "Curve Fit" || m_findingContent.Method == "MultiCurve Fit")
            {
                textBoxFindingContentValue.Text = GlobalDefinitions.ConvertNullableDoubleToString(m_findingContent.Value, GlobalDefinitions.FormattedStyle(m_findingContent.Value.Value, ApplicationSpace.ApplicationOptions.Decimal), CultureInfo.CurrentCulture);
            }
            else
            {
                textBoxFindingContentValue.Text = m_findingContent.Value.Value.ToString("R");
            }

            textBoxFindingContentMethod.Text = m_findingContent.Method;
            textBoxFindingContentType.Text = m_findingContent.Type;

            textBoxFindingDescription.Text = m_finding.Description;
            // Called last so that validation sees the final name and column text and the enable
            // state of OK matches them.
            HandleControlState();
        }

        /// <summary>
        /// Ticking Overwrite can turn a column warning into an allowed save, so OK's state is
        /// recomputed.
        /// </summary>
        private void kryptonCheckBoxOverwrite_CheckedChanged(object sender, EventArgs e)
        {
            HandleControlState();
        }

        private void SetType()
        {
        }

        /// <summary>
        /// Public, so it can be called directly; the enabled check stops such a call from saving
        /// while validation is failing.
        /// </summary>
        public void kryptonButtonOK_Click(object sender, EventArgs e)
        {
            if (!kryptonButtonOK.Enabled)
            {
                throw new Exception($"OK button is disabled!");
            }

            // With no content loaded, nothing is saved and no result is set, but in Search mode
            // the form still closes.
            if (m_findingContent != null)
            {
                UpdateFindingAndFindingContent();
                // The hiding property raises the save event, and the base property set next ends
                // the modal loop of base.ShowDialog.
                DialogResult = DialogResult.OK;
                base.DialogResult = DialogResult.OK;
            }

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix && ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search)
            {
                Close();
            }
        }

        /// <summary>
        /// Sets only the hiding property, so no event fires; the base result is not set here, and
        /// the form is closed explicitly.
        /// </summary>
        public void kryptonButtonCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix && ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search)
            {
                Close();
            }
        }

        /// <summary>
        /// Writes the raw, untrimmed text even though validation trimmed it. The compliance flag is
        /// assigned before the validation engine receives the content, and the finding is passed
        /// last so that it can be marked by its content's result.
        /// </summary>
        private void UpdateFindingAndFindingContent()
        {
            m_finding.Name = textBoxFindingName.Text;
            m_finding.Description = textBoxFindingDescription.Text;

            m_findingContent.TPRangeCompliant = ApplicationSpace.Workspace.GetTPRangeCompliant(m_findingContent.ColumnName, m_findingContent.Value);
            ApplicationSpace.Workspace.ValidationEngine.ValidateTPRange(m_findingContent);
            ApplicationSpace.Workspace.ValidationEngine.InvalidateFindingIfItsContentIsInValid(m_finding, m_findingContent);
        }

        private void textBoxFindingName_TextChanged(object sender, EventArgs e)
        {
            HandleControlState();
        }

        /// <summary>
        /// The column box is read-only, so this fires only when code sets its text, such as in
        /// Initialize and SetDefaultValues.
        /// </summary>
        private void textBoxFindingContentColumn_TextChanged(object sender, EventArgs e)
        {
            HandleControlState();
        }

        private void HandleControlState()
        {
            // Disabled first so that only the two duplicate-column branches below can turn it back
            // on; a Checked value left from earlier then no longer counts.
            kryptonCheckBoxOverwrite.Enabled = false;
            string findingName = textBoxFindingName.Text.Trim();
            string columnName = textBoxFindingContentColumn.Text.Trim();
            GlobalDefinitions.CreateFindingValidationErrorEnum findingNameIsValid = ValidateFindingName(findingName);
            GlobalDefinitions.CreateFindingValidationErrorEnum findingContentColumnNameIsValid = ValidateFindingContentColumnName(columnName);

            if (findingNameIsValid == GlobalDefinitions.CreateFindingValidationErrorEnum.None)
            {
                kryptonLabelNameErrorMessage.Text = string.Empty;
                kryptonLabelNameErrorMessage.ForeColor = Color.Black;
            }
            else if (findingNameIsValid == GlobalDefinitions.CreateFindingValidationErrorEnum.EmptyName)
            {
                kryptonLabelNameErrorMessage.Text = "Error: Finding name can not be empty.";
                kryptonLabelNameErrorMessage.ForeColor = Color.Red;
            }
            else if (findingNameIsValid == GlobalDefinitions.CreateFindingValidationErrorEnum.DuplicatedFindingName)
            {
                kryptonLabelNameErrorMessage.Text = $"Error: The finding \"{findingName}\" already exists.\nPlease select a new name.";
                kryptonLabelNameErrorMessage.ForeColor = Color.Red;
            }

            // A result that matches none of these branches leaves the column label text unchanged.
            if (findingContentColumnNameIsValid == GlobalDefinitions.CreateFindingValidationErrorEnum.None)
            {
                kryptonLabelColumnErrorMessage.Text = string.Empty;
                kryptonLabelColumnErrorMessage.ForeColor = Color.Black;
            }
            else if (findingContentColumnNameIsValid == GlobalDefinitions.CreateFindingValidationErrorEnum.EmptyName)
            {
                kryptonLabelColumnErrorMessage.Text = "Error: Column name can not be empty.";
                kryptonLabelColumnErrorMessage.ForeColor = Color.Red;
            }
            else if (findingContentColumnNameIsValid == GlobalDefinitions.CreateFindingValidationErrorEnum.DuplicatedFCColumnNameSameFC)
            {
                kryptonLabelColumnErrorMessage.Text = "Warning: The above column already exists.\nUse \"Overwrite\" checkbox to overwrite the existing one.";
                kryptonCheckBoxOverwrite.Enabled = true;
                kryptonLabelColumnErrorMessage.ForeColor = Color.Blue;
            }
            else if (findingContentColumnNameIsValid == GlobalDefinitions.CreateFindingValidationErrorEnum.DuplicatedFCColumnNameDifferentFC)
            {
                // In Replace mode a column owned by a different content cannot be overwritten, so
                // with Overwrite disabled OK stays off.
                if (m_findingActionEnum == GlobalDefinitions.FindingActionEnum.Replace)
                {
                    kryptonLabelColumnErrorMessage.Text = "Warning: The above column already exists.\nPlease select a different column.";
                    kryptonCheckBoxOverwrite.Enabled = false;
                }
                else
                {
                    kryptonLabelColumnErrorMessage.Text = "Warning: The above column already exists.\nUse \"Overwrite\" checkbox to overwrite the existing one.";
                    kryptonCheckBoxOverwrite.Enabled = true;
                }
                kryptonLabelColumnErrorMessage.ForeColor = Color.Blue;
            }

            // Example: name "Cost A" valid and column flagged DuplicatedFCColumnNameSameFC gives
            // Overwrite enabled; OK stays off until the box is ticked, whose CheckedChanged reruns
            // this check and enables OK.
            if (findingNameIsValid == GlobalDefinitions.CreateFindingValidationErrorEnum.None &&
                (findingContentColumnNameIsValid == GlobalDefinitions.CreateFindingValidationErrorEnum.None ||
                 (kryptonCheckBoxOverwrite.Enabled && kryptonCheckBoxOverwrite.Checked == true)))
            {
                kryptonButtonOK.Enabled = true;
            }
            else
            {
                kryptonButtonOK.Enabled = false;
            }
        }

        /// <summary>
        /// Receives the trimmed name, so a name of only spaces counts as EmptyName. The finding's
        /// Id is passed with the name to the workspace duplicate check.
        /// </summary>
        private GlobalDefinitions.CreateFindingValidationErrorEnum ValidateFindingName(string newFindingName)
        {
            if (m_skipValidation || m_finding == null)
            {
                return GlobalDefinitions.CreateFindingValidationErrorEnum.None;
            }

            if (string.IsNullOrEmpty(newFindingName))
            {
                return GlobalDefinitions.CreateFindingValidationErrorEnum.EmptyName;
            }

            if (ApplicationSpace.Workspace.HasDuplicatedFindingName(m_finding.Id, newFindingName))
            {
                return GlobalDefinitions.CreateFindingValidationErrorEnum.DuplicatedFindingName;
            }

            return GlobalDefinitions.CreateFindingValidationErrorEnum.None;
        }

        /// <summary>
        /// Returns the workspace result unchanged, which may be None or one of the two
        /// duplicate-column values handled in HandleControlState.
        /// </summary>
        private GlobalDefinitions.CreateFindingValidationErrorEnum ValidateFindingContentColumnName(string newFindingContentColumnName)
        {
            if (m_skipValidation || m_finding == null || m_findingContent == null)
            {
                return GlobalDefinitions.CreateFindingValidationErrorEnum.None;
            }

            if (string.IsNullOrEmpty(newFindingContentColumnName))
            {
                return GlobalDefinitions.CreateFindingValidationErrorEnum.EmptyName;
            }

            return ApplicationSpace.Workspace.CheckDuplicatedFindingContentColumnName(m_finding.Id, m_findingContent.Id, newFindingContentColumnName);
        }

        /// <summary>
        /// Returns an empty list for null content. In batch creation with the Distribution method
        /// it returns nine statistic names; otherwise it returns a list holding only the content's
        /// own Type.
        /// </summary>
        private List<string> GetTypeList(FindingContent fc)
        {
            List<string> typeList = new List<string>();
            if (fc == null)
            {
                return typeList;
            }

            if (ApplicationSpace.ApplicationOptions.BatchFindingCreation && fc.Method == "Distribution")
            {
                typeList.Add("Min");
                typeList.Add("Max");
                typeList.Add("25%");
                typeList.Add("75%");
                typeList.Add("Mean");
                typeList.Add("Median");
                typeList.Add("Mode");
                typeList.Add("Standard Deviation");
                typeList.Add("Coefficient of Variation");
            }
            else
            {
                typeList.Add(fc.Type);
            }

            return typeList;
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components holds designer-created non-control components, and it is released only on
            // an explicit dispose.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            // The base call releases the form and the controls it contains.
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SaveCostObjectFindingForm));
            kryptonButtonCancel = new KryptonButton();
            kryptonButtonOK = new KryptonButton();
            textBoxFindingName = new TextBox();
            kryptonLabelFindingName = new KryptonLabel();
            textBoxFindingDescription = new TextBox();
            kryptonLabelFindingDecription = new KryptonLabel();
            kryptonCheckBoxOverwrite = new KryptonCheckBox();
            kryptonLabelNameErrorMessage = new Label();
            kryptonLabelMethod = new KryptonLabel();
            kryptonLabelType = new KryptonLabel();
            textBoxFindingContentMethod = new TextBox();
            textBoxFindingContentType = new TextBox();
            kryptonLabelValue = new KryptonLabel();
            textBoxFindingContentValue = new TextBox();
            kryptonLabelColumnErrorMessage = new Label();
            kryptonLabelFindingContentColumn = new KryptonLabel();
            textBoxFindingContentColumn = new TextBox();
            groupBoxData = new GroupBox();
            groupBoxFinding = new GroupBox();
            groupBoxData.SuspendLayout();
            groupBoxFinding.SuspendLayout();
            SuspendLayout();
            // 
            // kryptonButtonCancel
            // 
            kryptonButtonCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            kryptonButtonCancel.Location = new Point(392, 480);
            kryptonButtonCancel.Name = "kryptonButtonCancel";
            kryptonButtonCancel.Size = new Size(65, 25);
            kryptonButtonCancel.TabIndex = 12;
            kryptonButtonCancel.Values.Text = "Cancel";
            kryptonButtonCancel.Click += kryptonButtonCancel_Click;
            // 
            // kryptonButtonOK
            // 
            kryptonButtonOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            kryptonButtonOK.Location = new Point(318, 480);
            kryptonButtonOK.Name = "kryptonButtonOK";
            kryptonButtonOK.Size = new Size(65, 25);
            kryptonButtonOK.TabIndex = 11;
            kryptonButtonOK.Values.Text = "OK";
            kryptonButtonOK.Click += kryptonButtonOK_Click;
            // 
            // textBoxFindingName
            // 
            textBoxFindingName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            textBoxFindingName.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            textBoxFindingName.Location = new Point(87, 28);
            textBoxFindingName.Name = "textBoxFindingName";
            textBoxFindingName.Size = new Size(345, 20);
            textBoxFindingName.TabIndex = 16;
            textBoxFindingName.TextChanged += textBoxFindingName_TextChanged;
            // 
            // kryptonLabelFindingName
            // 
            kryptonLabelFindingName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            kryptonLabelFindingName.Location = new Point(6, 28);
            kryptonLabelFindingName.Name = "kryptonLabelFindingName";
            kryptonLabelFindingName.Size = new Size(46, 20);
            kryptonLabelFindingName.TabIndex = 17;
            kryptonLabelFindingName.Values.Text = "Name:";
            // 
            // textBoxFindingDescription
            // 
            textBoxFindingDescription.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            textBoxFindingDescription.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            textBoxFindingDescription.Location = new Point(87, 99);
            textBoxFindingDescription.Multiline = true;
            textBoxFindingDescription.Name = "textBoxFindingDescription";
            textBoxFindingDescription.ScrollBars = ScrollBars.Vertical;
            textBoxFindingDescription.Size = new Size(345, 79);
            textBoxFindingDescription.TabIndex = 23;
            // 
            // kryptonLabelFindingDecription
            // 
            kryptonLabelFindingDecription.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            kryptonLabelFindingDecription.Location = new Point(6, 99);
            kryptonLabelFindingDecription.Name = "kryptonLabelFindingDecription";
            kryptonLabelFindingDecription.Size = new Size(75, 20);
            kryptonLabelFindingDecription.TabIndex = 22;
            kryptonLabelFindingDecription.Values.Text = "Description:";
            // 
            // kryptonCheckBoxOverwrite
            // 
            kryptonCheckBoxOverwrite.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            kryptonCheckBoxOverwrite.Location = new Point(12, 480);
            kryptonCheckBoxOverwrite.Name = "kryptonCheckBoxOverwrite";
            kryptonCheckBoxOverwrite.Size = new Size(76, 20);
            kryptonCheckBoxOverwrite.TabIndex = 25;
            kryptonCheckBoxOverwrite.Values.Text = "Overwrite";
            kryptonCheckBoxOverwrite.CheckedChanged += kryptonCheckBoxOverwrite_CheckedChanged;
            // 
            // kryptonLabelNameErrorMessage
            // 
            kryptonLabelNameErrorMessage.AutoSize = true;
            kryptonLabelNameErrorMessage.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            kryptonLabelNameErrorMessage.Location = new Point(84, 51);
            kryptonLabelNameErrorMessage.Name = "kryptonLabelNameErrorMessage";
            kryptonLabelNameErrorMessage.Size = new Size(103, 13);
            kryptonLabelNameErrorMessage.TabIndex = 27;
            kryptonLabelNameErrorMessage.Text = "NameErrorMessage:";
            // 
            // kryptonLabelMethod
            // 
            kryptonLabelMethod.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            kryptonLabelMethod.Location = new Point(6, 83);
            kryptonLabelMethod.Name = "kryptonLabelMethod";
            kryptonLabelMethod.Size = new Size(56, 20);
            kryptonLabelMethod.TabIndex = 10;
            kryptonLabelMethod.Values.Text = "Method:";
            // 
            // kryptonLabelType
            // 
            kryptonLabelType.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            kryptonLabelType.Location = new Point(6, 137);
            kryptonLabelType.Name = "kryptonLabelType";
            kryptonLabelType.Size = new Size(39, 20);
            kryptonLabelType.TabIndex = 14;
            kryptonLabelType.Values.Text = "Type:";
            // 
            // textBoxFindingContentMethod
            // 
            textBoxFindingContentMethod.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            textBoxFindingContentMethod.Enabled = false;
            textBoxFindingContentMethod.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            textBoxFindingContentMethod.Location = new Point(77, 83);
            textBoxFindingContentMethod.Name = "textBoxFindingContentMethod";
            textBoxFindingContentMethod.ReadOnly = true;
            textBoxFindingContentMethod.Size = new Size(355, 20);
            textBoxFindingContentMethod.TabIndex = 9;
            // 
            // textBoxFindingContentType
            // 
            textBoxFindingContentType.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            textBoxFindingContentType.Enabled = false;
            textBoxFindingContentType.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            textBoxFindingContentType.Location = new Point(75, 137);
            textBoxFindingContentType.Name = "textBoxFindingContentType";
            textBoxFindingContentType.ReadOnly = true;
            textBoxFindingContentType.Size = new Size(357, 20);
            textBoxFindingContentType.TabIndex = 24;
            // 
            // kryptonLabelValue
            // 
            kryptonLabelValue.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            kryptonLabelValue.Location = new Point(6, 191);
            kryptonLabelValue.Name = "kryptonLabelValue";
            kryptonLabelValue.Size = new Size(44, 20);
            kryptonLabelValue.TabIndex = 8;
            kryptonLabelValue.Values.Text = "Value:";
            // 
            // textBoxFindingContentValue
            // 
            textBoxFindingContentValue.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            textBoxFindingContentValue.Enabled = false;
            textBoxFindingContentValue.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            textBoxFindingContentValue.Location = new Point(75, 191);
            textBoxFindingContentValue.Name = "textBoxFindingContentValue";
            textBoxFindingContentValue.ReadOnly = true;
            textBoxFindingContentValue.Size = new Size(357, 20);
            textBoxFindingContentValue.TabIndex = 7;
            // 
            // kryptonLabelColumnErrorMessage
            // 
            kryptonLabelColumnErrorMessage.AutoSize = true;
            kryptonLabelColumnErrorMessage.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            kryptonLabelColumnErrorMessage.Location = new Point(74, 49);
            kryptonLabelColumnErrorMessage.Name = "kryptonLabelColumnErrorMessage";
            kryptonLabelColumnErrorMessage.Size = new Size(110, 13);
            kryptonLabelColumnErrorMessage.TabIndex = 28;
            kryptonLabelColumnErrorMessage.Text = "ColumnErrorMessage:";
            // 
            // kryptonLabelFindingContentColumn
            // 
            kryptonLabelFindingContentColumn.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            kryptonLabelFindingContentColumn.Location = new Point(6, 26);
            kryptonLabelFindingContentColumn.Name = "kryptonLabelFindingContentColumn";
            kryptonLabelFindingContentColumn.Size = new Size(56, 20);
            kryptonLabelFindingContentColumn.TabIndex = 1;
            kryptonLabelFindingContentColumn.Values.Text = "Column:";
            // 
            // textBoxFindingContentColumn
            // 
            textBoxFindingContentColumn.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            textBoxFindingContentColumn.Enabled = false;
            textBoxFindingContentColumn.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            textBoxFindingContentColumn.Location = new Point(77, 26);
            textBoxFindingContentColumn.Name = "textBoxFindingContentColumn";
            textBoxFindingContentColumn.ReadOnly = true;
            textBoxFindingContentColumn.Size = new Size(355, 20);
            textBoxFindingContentColumn.TabIndex = 0;
            textBoxFindingContentColumn.TextChanged += textBoxFindingContentColumn_TextChanged;
            // 
            // groupBoxData
            // 
            groupBoxData.Controls.Add(kryptonLabelFindingContentColumn);
            groupBoxData.Controls.Add(textBoxFindingContentColumn);
            groupBoxData.Controls.Add(kryptonLabelMethod);
            groupBoxData.Controls.Add(kryptonLabelType);
            groupBoxData.Controls.Add(textBoxFindingContentMethod);
            groupBoxData.Controls.Add(kryptonLabelColumnErrorMessage);
            groupBoxData.Controls.Add(textBoxFindingContentType);
            groupBoxData.Controls.Add(textBoxFindingContentValue);
            groupBoxData.Controls.Add(kryptonLabelValue);
            groupBoxData.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, 0);
            groupBoxData.Location = new Point(12, 231);
            groupBoxData.Name = "groupBoxData";
            groupBoxData.Size = new Size(445, 230);
            groupBoxData.TabIndex = 29;
            groupBoxData.TabStop = false;
            groupBoxData.Text = "Data";
            // 
            // groupBoxFinding
            // 
            groupBoxFinding.Controls.Add(kryptonLabelFindingDecription);
            groupBoxFinding.Controls.Add(textBoxFindingDescription);
            groupBoxFinding.Controls.Add(textBoxFindingName);
            groupBoxFinding.Controls.Add(kryptonLabelFindingName);
            groupBoxFinding.Controls.Add(kryptonLabelNameErrorMessage);
            groupBoxFinding.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, 0);
            groupBoxFinding.Location = new Point(12, 12);
            groupBoxFinding.Name = "groupBoxFinding";
            groupBoxFinding.Size = new Size(445, 201);
            groupBoxFinding.TabIndex = 30;
            groupBoxFinding.TabStop = false;
            groupBoxFinding.Text = "Finding";
            // 
            // SaveFindingForm
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(469, 517);
            Controls.Add(groupBoxFinding);
            Controls.Add(groupBoxData);
            Controls.Add(kryptonCheckBoxOverwrite);
            Controls.Add(kryptonButtonCancel);
            Controls.Add(kryptonButtonOK);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            Icon = (Icon)resources.GetObject("$this.Icon");
            Name = "SaveFindingForm";
            Text = "Create Finding";
            groupBoxData.ResumeLayout(false);
            groupBoxData.PerformLayout();
            groupBoxFinding.ResumeLayout(false);
            groupBoxFinding.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion
    }
}
