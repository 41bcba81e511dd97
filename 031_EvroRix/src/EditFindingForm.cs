/*
 * Lets the user edit a Finding's name and description in a modal dialog. The caller assigns
 * Finding and then calls ShowDialog, which copies the finding into the text boxes and validates
 * it. Each edit to the name re-runs HandleControlState, which enables OK only when
 * ValidateFindingName returns None. OK writes the text back to the finding and sets DialogResult,
 * whose setter raises OnEditFindingFormButtonClicked for OK only. The window opens, and the
 * buttons close it, only when the application owner is EvroRix and the project action is Search.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using ValvoVex;
using Krypton.Toolkit;

using static EvroRix.GlobalDefinitions;
using EvroRix.Properties;

namespace EvroRix
{
    public partial class EditFindingForm : KryptonForm
    {
        private Finding m_finding;
        /// <summary>
        /// Backs the hidden DialogResult property; None means no button has set a result yet.
        /// </summary>
        private DialogResult m_dr;

        public delegate void EditFindingFormButtonClickedEventHandler(object sender, EventArgs e);
        public event EditFindingFormButtonClickedEventHandler OnEditFindingFormButtonClicked;

        public EditFindingForm()
        {
            Icon = Properties.Resources.MainIcon;

            InitializeComponent();

            SetDefaultValues();
        }

        public Finding Finding
        {
            get { return m_finding; }
            set { m_finding = value; }
        }

        /// <summary>
        /// Returns void and hides Form.ShowDialog, so callers read DialogResult afterwards. Finding
        /// must be set first, because Initialize dereferences m_finding.
        /// </summary>
        public new void ShowDialog()
        {
            Initialize();

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix &&
                ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search)
            {
                // Reset so that a result left over from an earlier showing is not mistaken for a
                // button press.
                m_dr = DialogResult.None;
                DialogResult result = base.ShowDialog();
                // No button set a result, for example when the window is closed from the title
                // bar, so the base result is copied through the property setter instead.
                if (m_dr == DialogResult.None)
                {
                    DialogResult = result;
                }
            }
        }

        public void SetDefaultValues()
        {
            m_dr = DialogResult.None;

            // Clears the edited finding, so Finding must be assigned again before the next
            // ShowDialog.
            m_finding = null;

            textBoxFindingName.Text = string.Empty;
            textBoxFindingDescription.Text = string.Empty;

            labelFindingErrorMessage.Text = string.Empty;
            labelFindingErrorMessage.ForeColor = System.Drawing.Color.Black;
        }

        public TextBox GetFindingNameTextBox()
        {
            return textBoxFindingName;
        }

        public TextBox GetFindingDescriptionTextBox()
        {
            return textBoxFindingDescription;
        }

        public System.Windows.Forms.Label GetNameErrorLabel()
        {
            return labelFindingErrorMessage;
        }


        public KryptonButton GetOKButton()
        {
            return kryptonButtonOK;
        }


        private void Initialize()
        {
            textBoxFindingName.Text = m_finding.Name;
            // Puts the caret at the start of the name without selecting any text.
            textBoxFindingName.Select(0, 0);

            textBoxFindingDescription.Text = m_finding.Description;
            textBoxFindingDescription.Focus();

            // Validates the loaded name right away so the OK button and error label match it
            // before any typing.
            HandleControlState();
        }

        public new DialogResult DialogResult
        {
            get { return m_dr; }
            // Only an OK result notifies subscribers; Cancel and None are just stored.
            private set
            {
                m_dr = value;
                if (OnEditFindingFormButtonClicked != null && m_dr == DialogResult.OK)
                {
                    OnEditFindingFormButtonClicked(this, EventArgs.Empty);
                }
            }
        }
        public void kryptonButtonOK_Click(object sender, EventArgs e)
        {
            // The handler is public, so a direct call while validation fails throws instead of
            // saving an invalid name.
            if (kryptonButtonOK.Enabled == false)
            {
                throw new Exception("OK button is disabled!");
            }

            // With no finding, nothing is saved and DialogResult keeps its earlier value.
            if (m_finding != null)
            {
                UpdateFinding();
                DialogResult = DialogResult.OK;
            }

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix &&
                ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search)
            {
                Close();
            }
        }

        public void kryptonButtonCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix &&
                ApplicationSpace.Workspace.Project.ProjectActionEnum == GlobalDefinitions.ProjectActionEnum.Search)
            {
                Close();
            }
        }

        private void UpdateFinding()
        {
            // Stores the text as typed, untrimmed, even though validation checked the trimmed
            // form.
            m_finding.Name = textBoxFindingName.Text;
            m_finding.Description = textBoxFindingDescription.Text;
        }

        private void textBoxFindingName_TextChanged(object sender, EventArgs e)
        {
            HandleControlState();
        }

        private void HandleControlState()
        {
            // Trimming makes a name of only spaces count as empty, and it is the trimmed name that
            // appears in the duplicate message.
            string FindingName = textBoxFindingName.Text.Trim();

            GlobalDefinitions.CreateFindingValidationErrorEnum findingValidationErrorEnum = ValidateFindingName(FindingName);

            if (findingValidationErrorEnum == GlobalDefinitions.CreateFindingValidationErrorEnum.None)
            {
                labelFindingErrorMessage.Text = string.Empty;
                labelFindingErrorMessage.ForeColor = System.Drawing.Color.Black;
            }
            else if (findingValidationErrorEnum == GlobalDefinitions.CreateFindingValidationErrorEnum.EmptyName)
            {
                labelFindingErrorMessage.Text = "Error: Finding name can not be empty.";
                labelFindingErrorMessage.ForeColor = System.Drawing.Color.Red;
            }
            else if (findingValidationErrorEnum == GlobalDefinitions.CreateFindingValidationErrorEnum.DuplicatedFindingName)
            {
                labelFindingErrorMessage.Text = "Error: This finding name \"" + FindingName + "\" already exists." + "\n" +
                                                  "Please select a new name.";
                labelFindingErrorMessage.ForeColor = System.Drawing.Color.Red;
            }

            // OK is enabled for None and disabled for either error.
            if (findingValidationErrorEnum == CreateFindingValidationErrorEnum.None)
            {
                kryptonButtonOK.Enabled = true;
            }
            else
            {
                kryptonButtonOK.Enabled = false;
            }
        }

        private CreateFindingValidationErrorEnum ValidateFindingName(string newFindingName)
        {
            // With no finding to edit, every name passes and OK stays enabled.
            if (m_finding == null)
            {
                return CreateFindingValidationErrorEnum.None;
            }

            // For example, "   " trims to "" and returns EmptyName before the workspace is
            // consulted.
            if (string.IsNullOrEmpty(newFindingName) == true)
            {
                return CreateFindingValidationErrorEnum.EmptyName;
            }

            if (ApplicationSpace.Workspace.HasDuplicatedFindingName(m_finding.Id, newFindingName))
            {
                return CreateFindingValidationErrorEnum.DuplicatedFindingName;
            }

            return CreateFindingValidationErrorEnum.None;
        }
    }
}
