namespace EvroRix {
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Collections.Generic;

    partial class SaveFindingForm {
        public delegate void SaveFindingFormButtonClickedEventHandler(object sender, EventArgs e);
        public event SaveFindingFormButtonClickedEventHandler OnSaveFindingFormButtonClicked;

        FindingContent m_findingContent;
        Finding m_finding;
        System.Windows.Forms.DialogResult m_dr = System.Windows.Forms.DialogResult.None;
        GlobalDefinitions.FindingActionEnum m_findingActionEnum = GlobalDefinitions.FindingActionEnum.Create;
        GlobalDefinitions.ApplicationControls m_currentControl
            = GlobalDefinitions.ApplicationControls.Undefined;
        private TextBox textBoxFindingName;
        private Krypton.Toolkit.KryptonLabel kryptonLabelSelectFindingName;
        private Krypton.Toolkit.KryptonLabel kryptonLabelFindingDecription;
        private TextBox textBoxFindingDescription;
        private Krypton.Toolkit.KryptonLabel kryptonLabelValue;
        private TextBox textBoxFindingValue;
        private Krypton.Toolkit.KryptonLabel kryptonLabelMethod;
        private TextBox textBoxFindingMethod;
        private Krypton.Toolkit.KryptonLabel kryptonLabelWarningMessage;
        private Krypton.Toolkit.KryptonButton kryptonButtonOK;
        private Krypton.Toolkit.KryptonButton kryptonButtonCancel;
        private Krypton.Toolkit.KryptonLabel kryptonLabelType;
        private ComboBox comboBoxType;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public new void ShowDialog()
        {
            Initialize();

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix
                && ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search)
            {
                m_dr = System.Windows.Forms.DialogResult.None;
                System.Windows.Forms.DialogResult dr = base.ShowDialog();
                if (m_dr == System.Windows.Forms.DialogResult.None)
                {
                    DialogResult = dr;
                }
            }
        }

        public void SetDefaultValues()
        {
            DialogResult = System.Windows.Forms.DialogResult.None;
            FindingActionEnum = GlobalDefinitions.FindingActionEnum.Create;
            CurrentControl = GlobalDefinitions.ApplicationControls.Undefined;

            m_findingContent = null;
            m_finding = null;
        }

        public System.Windows.Forms.TextBox GetFindingNameTextBox()
        {
            return textBoxFindingName;
        }

        public System.Windows.Forms.TextBox GetFindingValueTextBox()
        {
            return textBoxFindingValue;
        }

        public System.Windows.Forms.TextBox GetFindingMethodTextBox()
        {
            return textBoxFindingMethod;
        }

        public System.Windows.Forms.ComboBox GetFindingType()
        {
            return comboBoxType;
        }

        public System.Windows.Forms.TextBox GetFindingDescriptionTextBox()
        {
            return textBoxFindingDescription;
        }

        public Krypton.Toolkit.KryptonButton GetOKButton()
        {
            return kryptonButtonOK;
        }

        private void Initialize()
        {
            if (m_findingActionEnum == GlobalDefinitions.FindingActionEnum.Create)
            {
                Text = "Create Finding";
            }
            else if (m_findingActionEnum == GlobalDefinitions.FindingActionEnum.Edit)
            {
                Text = "Edit Finding";
            }
            else if (m_findingActionEnum == GlobalDefinitions.FindingActionEnum.Replace)
            {
                Text = "Replace Finding";
            }

            textBoxFindingName.Text = m_findingContent.Name;
            textBoxFindingName.Select(0, 0);
            if (m_findingContent.Method == "Curve Fit" || m_findingContent.Method == "MultiCurve Fit")
            {
                textBoxFindingValue.Text = GlobalDefinitions.ConvertNullableDoubleToString(
                    m_findingContent.Value
                    , GlobalDefinitions.FormattedStyle(m_findingContent.Value.Value, ApplicationSpace.ApplicationOptions.Decimal)
                    , System.Globalization.CultureInfo.CurrentCulture);
            }
            else
            {
                textBoxFindingValue.Text = m_findingContent.Value.Value.ToString("R");
            }

            textBoxFindingMethod.Text = m_findingContent.Method;

            SetType();

            textBoxFindingDescription.Text = m_finding.Description;
            textBoxFindingDescription.Focus();
        }

        private void SetType()
        {
            comboBoxType.Items.Clear();
            foreach (var type in GetTypeList(m_findingContent))
            {
                comboBoxType.Items.Add(type.ToString());
            }
            for (int i = 0; i < comboBoxType.Items.Count; i++)
            {
                if (comboBoxType.Items[i].ToString() == m_findingContent.Type)
                {
                    comboBoxType.SelectedIndex = i;
                    break;
                }
            }
            if (ApplicationSpace.ApplicationOptions.BatchFindingCreation)
            {
                comboBoxType.Enabled = true;
            }
            else
            {
                comboBoxType.Enabled = false;
            }
        }

        public void kryptonButtonOK_Click(object sender, EventArgs e)
        {
            if(kryptonButtonOK.Enabled == false)
            {
                throw new Exception("OK button is disabled!");
            }

            if (m_findingContent != null)
            {
                UpdateFinding();
                DialogResult = System.Windows.Forms.DialogResult.OK;
            }

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix
                && ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search)
            {
                Close();
            }
        }

        public void kryptonButtonCancel_Click(object sender, EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix
                && ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search)
            {
                Close();
            }
        }

        private bool HasDuplicatedName(string newFindingName)
        {
            Finding findingBefore = ApplicationSpace.Workspace.GetFinding(m_findingContent.FindingId);
            if (findingBefore != null)
            {
                foreach (Finding finding in ApplicationSpace.Workspace.ProjectFindings)
                {
                    if (finding.Id != findingBefore.Id &&
                        finding.Name == newFindingName)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        private void UpdateFinding()
        {
            m_findingContent.Name = textBoxFindingName.Text;
            m_finding.Description = textBoxFindingDescription.Text;

            if (m_finding.Type == GlobalDefinitions.FindingType.InputFinding)
            {
                m_finding.Name = m_findingContent.Name;
            }
        }

        private void textBoxFindingName_TextChanged(object sender, EventArgs e)
        {
            if (String.IsNullOrEmpty(textBoxFindingName.Text) || String.IsNullOrWhiteSpace(textBoxFindingName.Text))
            {
                kryptonButtonOK.Enabled = false;
                return;
            }

            if (HasDuplicatedName(textBoxFindingName.Text))
            {
                kryptonLabelWarningMessage.Values.Text = "This finding name already exists.\nPlease select a new name.";
                kryptonButtonOK.Enabled = false;
                return;
            }

            kryptonLabelWarningMessage.Values.Text = "";
            kryptonButtonOK.Enabled = true;
        }

        private List<string> GetTypeList(FindingContent fc)
        {
            var typeList = new List<string>();
            if(fc == null)
            {
                return typeList;
            }

            if(ApplicationSpace.ApplicationOptions.BatchFindingCreation && fc.Method == "Distribution")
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

        public new System.Windows.Forms.DialogResult DialogResult
        {
            private set
            {
                m_dr = value;
                if (OnSaveFindingFormButtonClicked != null && m_dr == System.Windows.Forms.DialogResult.OK)
                {
                    OnSaveFindingFormButtonClicked(this, EventArgs.Empty);
                }
            }
            get
            {
                return m_dr;
            }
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

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.textBoxFindingName = new System.Windows.Forms.TextBox();
            this.kryptonLabelSelectFindingName = new Krypton.Toolkit.KryptonLabel();
            this.kryptonLabelFindingDecription = new Krypton.Toolkit.KryptonLabel();
            this.textBoxFindingDescription = new System.Windows.Forms.TextBox();
            this.kryptonLabelValue = new Krypton.Toolkit.KryptonLabel();
            this.textBoxFindingValue = new System.Windows.Forms.TextBox();
            this.kryptonLabelMethod = new Krypton.Toolkit.KryptonLabel();
            this.textBoxFindingMethod = new System.Windows.Forms.TextBox();
            this.kryptonLabelWarningMessage = new Krypton.Toolkit.KryptonLabel();
            this.kryptonButtonOK = new Krypton.Toolkit.KryptonButton();
            this.kryptonButtonCancel = new Krypton.Toolkit.KryptonButton();
            this.kryptonLabelType = new Krypton.Toolkit.KryptonLabel();
            this.comboBoxType = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // textBoxFindingName
            // 
            this.textBoxFindingName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxFindingName.Location = new System.Drawing.Point(67, 8);
            this.textBoxFindingName.Name = "textBoxFindingName";
            this.textBoxFindingName.Size = new System.Drawing.Size(271, 20);
            this.textBoxFindingName.TabIndex = 0;
            this.textBoxFindingName.TextChanged += new System.EventHandler(this.textBoxFindingName_TextChanged);
            // 
            // kryptonLabelSelectFindingName
            // 
            this.kryptonLabelSelectFindingName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonLabelSelectFindingName.Location = new System.Drawing.Point(8, 8);
            this.kryptonLabelSelectFindingName.Name = "kryptonLabelSelectFindingName";
            this.kryptonLabelSelectFindingName.Size = new System.Drawing.Size(46, 20);
            this.kryptonLabelSelectFindingName.TabIndex = 1;
            this.kryptonLabelSelectFindingName.Values.Text = "Name:";
            // 
            // kryptonLabelFindingDecription
            // 
            this.kryptonLabelFindingDecription.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonLabelFindingDecription.Location = new System.Drawing.Point(8, 168);
            this.kryptonLabelFindingDecription.Name = "kryptonLabelFindingDecription";
            this.kryptonLabelFindingDecription.Size = new System.Drawing.Size(75, 20);
            this.kryptonLabelFindingDecription.TabIndex = 2;
            this.kryptonLabelFindingDecription.Values.Text = "Description:";
            // 
            // textBoxFindingDescription
            // 
            this.textBoxFindingDescription.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxFindingDescription.Location = new System.Drawing.Point(12, 194);
            this.textBoxFindingDescription.Multiline = true;
            this.textBoxFindingDescription.Name = "textBoxFindingDescription";
            this.textBoxFindingDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.textBoxFindingDescription.Size = new System.Drawing.Size(326, 143);
            this.textBoxFindingDescription.TabIndex = 3;
            // 
            // kryptonLabelValue
            // 
            this.kryptonLabelValue.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonLabelValue.Location = new System.Drawing.Point(8, 48);
            this.kryptonLabelValue.Name = "kryptonLabelValue";
            this.kryptonLabelValue.Size = new System.Drawing.Size(44, 20);
            this.kryptonLabelValue.TabIndex = 8;
            this.kryptonLabelValue.Values.Text = "Value:";
            // 
            // textBoxFindingValue
            // 
            this.textBoxFindingValue.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxFindingValue.Enabled = false;
            this.textBoxFindingValue.Location = new System.Drawing.Point(67, 48);
            this.textBoxFindingValue.Name = "textBoxFindingValue";
            this.textBoxFindingValue.Size = new System.Drawing.Size(271, 20);
            this.textBoxFindingValue.TabIndex = 7;
            // 
            // kryptonLabelMethod
            // 
            this.kryptonLabelMethod.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonLabelMethod.Location = new System.Drawing.Point(8, 88);
            this.kryptonLabelMethod.Name = "kryptonLabelMethod";
            this.kryptonLabelMethod.Size = new System.Drawing.Size(56, 20);
            this.kryptonLabelMethod.TabIndex = 10;
            this.kryptonLabelMethod.Values.Text = "Method:";
            // 
            // textBoxFindingMethod
            // 
            this.textBoxFindingMethod.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxFindingMethod.Enabled = false;
            this.textBoxFindingMethod.Location = new System.Drawing.Point(67, 88);
            this.textBoxFindingMethod.Name = "textBoxFindingMethod";
            this.textBoxFindingMethod.Size = new System.Drawing.Size(271, 20);
            this.textBoxFindingMethod.TabIndex = 9;
            // 
            // kryptonLabelWarningMessage
            // 
            this.kryptonLabelWarningMessage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonLabelWarningMessage.Location = new System.Drawing.Point(185, 380);
            this.kryptonLabelWarningMessage.Name = "kryptonLabelWarningMessage";
            this.kryptonLabelWarningMessage.Size = new System.Drawing.Size(6, 2);
            this.kryptonLabelWarningMessage.TabIndex = 1;
            this.kryptonLabelWarningMessage.Values.Text = "";
            // 
            // kryptonButtonOK
            // 
            this.kryptonButtonOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonButtonOK.Location = new System.Drawing.Point(199, 357);
            this.kryptonButtonOK.Name = "kryptonButtonOK";
            this.kryptonButtonOK.Size = new System.Drawing.Size(65, 25);
            this.kryptonButtonOK.TabIndex = 11;
            this.kryptonButtonOK.Values.Text = "OK";
            this.kryptonButtonOK.Click += new System.EventHandler(this.kryptonButtonOK_Click);
            // 
            // kryptonButtonCancel
            // 
            this.kryptonButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonButtonCancel.Location = new System.Drawing.Point(273, 357);
            this.kryptonButtonCancel.Name = "kryptonButtonCancel";
            this.kryptonButtonCancel.Size = new System.Drawing.Size(65, 25);
            this.kryptonButtonCancel.TabIndex = 12;
            this.kryptonButtonCancel.Values.Text = "Cancel";
            this.kryptonButtonCancel.Click += new System.EventHandler(this.kryptonButtonCancel_Click);
            // 
            // kryptonLabelType
            // 
            this.kryptonLabelType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonLabelType.Location = new System.Drawing.Point(8, 128);
            this.kryptonLabelType.Name = "kryptonLabelType";
            this.kryptonLabelType.Size = new System.Drawing.Size(39, 20);
            this.kryptonLabelType.TabIndex = 14;
            this.kryptonLabelType.Values.Text = "Type:";
            // 
            // comboBoxType
            // 
            this.comboBoxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxType.FormattingEnabled = true;
            this.comboBoxType.Location = new System.Drawing.Point(67, 126);
            this.comboBoxType.Name = "comboBoxType";
            this.comboBoxType.Size = new System.Drawing.Size(271, 21);
            this.comboBoxType.TabIndex = 15;
            // 
            // SaveFindingForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(350, 394);
            this.Controls.Add(this.comboBoxType);
            this.Controls.Add(this.kryptonLabelType);
            this.Controls.Add(this.kryptonButtonCancel);
            this.Controls.Add(this.kryptonButtonOK);
            this.Controls.Add(this.kryptonLabelWarningMessage);
            this.Controls.Add(this.kryptonLabelMethod);
            this.Controls.Add(this.textBoxFindingMethod);
            this.Controls.Add(this.kryptonLabelValue);
            this.Controls.Add(this.textBoxFindingValue);
            this.Controls.Add(this.textBoxFindingDescription);
            this.Controls.Add(this.kryptonLabelFindingDecription);
            this.Controls.Add(this.kryptonLabelSelectFindingName);
            this.Controls.Add(this.textBoxFindingName);
            this.Name = "SaveFindingForm";
            this.Text = "Create Finding";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

    }
}
