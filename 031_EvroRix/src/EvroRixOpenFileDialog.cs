/*
 * Wraps an OpenFileDialog and forwards Title, Filter, FilterIndex, RestoreDirectory and FileName
 * to it. ShowDialog opens the real dialog only when ApplicationSpace.Owner is EvroRix and routes
 * the result through the DialogResult setter. OK raises OnEvroRixOpenFileDialogOpenClicked, and
 * any other result restores defaults. Because that setter is public, callers can also drive the
 * outcome directly after setting FileName. Exceptions from handlers are caught, defaults restored
 * and the message shown through the shared message box.
 */
using System;
using System.Windows.Forms;

namespace EvroRix
{
    public class EvroRixOpenFileDialog
    {
        #region Delegates
        public delegate void EvroRixOpenFileDialogOpenClickedEvenHandler(object sender, EventArgs e);
        public event EvroRixOpenFileDialogOpenClickedEvenHandler OnEvroRixOpenFileDialogOpenClicked; 
        #endregion

        #region Private Variables
        /// <summary>
        /// One inner dialog is reused across calls, so anything SetDefaultValues does not touch,
        /// such as Title, carries over to the next use.
        /// </summary>
        private OpenFileDialog m_openFileDialog = new OpenFileDialog();
        private DialogResult m_dr = DialogResult.Cancel;
        private GlobalDefinitions.OpenFileDialogActionEnum m_openFileDialogActionEnum;
        #endregion

        #region Constructor
        public EvroRixOpenFileDialog()
        {
            SetDefaultValues();
        }

        /// <summary>
        /// Handlers read FileName and the action from this wrapper; defaults are restored only on
        /// failure, so after success the chosen file stays set.
        /// </summary>
        private void Open()
        {
            try
            {
                if (OnEvroRixOpenFileDialogOpenClicked != null)
                {
                    OnEvroRixOpenFileDialogOpenClicked(this, new EventArgs());
                }
            }
            catch (Exception ex)
            {
                SetDefaultValues();
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Title is left untouched, and the action always falls back to OpenProject.
        /// </summary>
        public void SetDefaultValues()
        {
            this.Filter = "";
            this.FilterIndex = 0;
            this.RestoreDirectory = true;
            this.FileName = "";

            this.OpenFileDialogActionEnum = GlobalDefinitions.OpenFileDialogActionEnum.OpenProject;
        }
        #endregion

        #region Properties

        public string Title
        {
            set { m_openFileDialog.Title = value; }
            get { return m_openFileDialog.Title; }
        }
        public string Filter
        {
            set { m_openFileDialog.Filter = value; }
            get { return m_openFileDialog.Filter; }
        }
        public int FilterIndex
        {
            set { m_openFileDialog.FilterIndex = value; }
            get { return m_openFileDialog.FilterIndex; }
        }
        public bool RestoreDirectory
        {
            set { m_openFileDialog.RestoreDirectory = value; }
            get { return m_openFileDialog.RestoreDirectory; }
        }
        public String FileName
        {
            set { m_openFileDialog.FileName = value; }
            get { return m_openFileDialog.FileName; }
        }

        public GlobalDefinitions.OpenFileDialogActionEnum OpenFileDialogActionEnum
        {
            set { m_openFileDialogActionEnum = value; }
            get { return m_openFileDialogActionEnum; }
        }
        #endregion
        /// <summary>
        /// For example, setting OK with FileName "a.prj" raises the open event with that name,
        /// while setting Cancel clears Filter and FileName without raising any event.
        /// </summary>
        public DialogResult DialogResult
        {
            get { return m_dr; }
            set
            {
                m_dr = value;
                if (m_dr == DialogResult.OK)
                    Open();
                else
                    SetDefaultValues();
            }
        }
        public void ShowDialog()
        {
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
                DialogResult = m_openFileDialog.ShowDialog();
        }
        /// <summary>
        /// Goes through the setter, so cancelling also restores defaults.
        /// </summary>
        private void Cancel()
        {
            DialogResult = DialogResult.Cancel;
        }
    }
}
