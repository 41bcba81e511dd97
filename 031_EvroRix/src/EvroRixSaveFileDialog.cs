/*
 * Wraps a SaveFileDialog, forwarding its common settings plus InitialDirectory to the inner
 * dialog. ShowDialog opens it only when ApplicationSpace.Owner is EvroRix and sends the result
 * through the DialogResult setter. OK calls Save, which raises OnEvroRixSaveFileDialogSaveClicked,
 * and any other result calls Cancel, which restores defaults and then raises
 * OnEvroRixSaveFileDialogCancelClicked. Handler exceptions are caught in both paths, defaults
 * restored, and the message shown through the shared message box.
 */
using System;
using System.Windows.Forms;

namespace EvroRix
{
    public class EvroRixSaveFileDialog
    {
        #region Delegates
        public delegate void EvroRixSaveFileDialogSaveClickedEvenHandler(object sender, EventArgs e);
        public event EvroRixSaveFileDialogSaveClickedEvenHandler OnEvroRixSaveFileDialogSaveClicked;

        public delegate void EvroRixSaveFileDialogCancelClickedEvenHandler(object sender, EventArgs e);
        public event EvroRixSaveFileDialogCancelClickedEvenHandler OnEvroRixSaveFileDialogCancelClicked;
        #endregion

        #region Private Variables
        private SaveFileDialog m_saveFileDialog = new SaveFileDialog();
        /// <summary>
        /// Starts as Cancel; the constructor only resets the dialog settings and the action, so
        /// this value stays until a result is assigned.
        /// </summary>
        private DialogResult m_dr = DialogResult.Cancel;
        private GlobalDefinitions.SaveFileDialogActionEnum m_saveFileDialogActionEnum;
        #endregion

        #region Constructor
        public EvroRixSaveFileDialog()
        {
            SetDefaultValues();
        }
        #endregion

        #region Public Properties
        public string Title
        {
            set { m_saveFileDialog.Title = value; }
            get { return m_saveFileDialog.Title; }
        }
        public string Filter
        {
            set { m_saveFileDialog.Filter = value; }
            get { return m_saveFileDialog.Filter; }
        }
        public int FilterIndex
        {
            set { m_saveFileDialog.FilterIndex = value; }
            get { return m_saveFileDialog.FilterIndex; }
        }
        public bool RestoreDirectory
        {
            set { m_saveFileDialog.RestoreDirectory = value; }
            get { return m_saveFileDialog.RestoreDirectory; }
        }
        public String InitialDirectory
        {
            set { m_saveFileDialog.InitialDirectory = value; }
            get { return m_saveFileDialog.InitialDirectory; }
        }
        public String FileName
        {
            set { m_saveFileDialog.FileName = value; }
            get { return m_saveFileDialog.FileName; }
        }
        public GlobalDefinitions.SaveFileDialogActionEnum SaveFileDialogActionEnum
        {
            set { m_saveFileDialogActionEnum = value; }
            get { return m_saveFileDialogActionEnum; }
        }
        #endregion
        /// <summary>
        /// Every result other than OK, such as No or Abort, is treated as a cancel and raises the
        /// cancel event.
        /// </summary>
        public DialogResult DialogResult
        {
            get { return m_dr; }
            set
            {
                m_dr = value;
                if (m_dr == DialogResult.OK)
                    Save();
                else
                    Cancel();
            }
        }
        public void ShowDialog()
        {
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
                DialogResult = m_saveFileDialog.ShowDialog();
        }
        /// <summary>
        /// Title and InitialDirectory are not reset, so they persist across uses; the action falls
        /// back to SaveProject.
        /// </summary>
        public void SetDefaultValues()
        {
            this.Filter = "";
            this.FilterIndex = 0;
            this.RestoreDirectory = true;
            this.FileName = "";
            this.SaveFileDialogActionEnum = GlobalDefinitions.SaveFileDialogActionEnum.SaveProject;
        }
        /// <summary>
        /// Public, so calling it directly raises the save event without DialogResult becoming OK;
        /// on success nothing is reset and FileName stays available.
        /// </summary>
        public void Save()
        {
            try
            {
                if (OnEvroRixSaveFileDialogSaveClicked != null)
                {
                    OnEvroRixSaveFileDialogSaveClicked(this, new EventArgs());
                }
            }
            catch (Exception ex)
            {
                SetDefaultValues();
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
            }
        }
        /// <summary>
        /// Defaults are restored before handlers run, so cancel handlers see an empty FileName and
        /// the SaveProject action rather than the caller's values; a throwing handler causes a
        /// second reset and a message.
        /// </summary>
        public void Cancel()
        {
            try
            {
                SetDefaultValues();
                if (OnEvroRixSaveFileDialogCancelClicked != null)
                {
                    OnEvroRixSaveFileDialogCancelClicked(this, new EventArgs());
                }
            }
            catch (Exception ex)
            {
                SetDefaultValues();
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
            }
        }
    }
}
