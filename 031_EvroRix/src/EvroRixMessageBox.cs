/*
 * Wraps the WinForms message box so that it is shown only when ApplicationSpace.Owner is EvroRix;
 * otherwise the text, caption, buttons and icon are only recorded, and callers answer by calling
 * Yes, No, OK or Cancel. Every assignment through the DialogResult setter raises
 * OnMessageBoxButtonClicked, so subscribers react the same way to a real click and to those calls.
 * MessageBoxActionEnum tags what an answer means, and OK clears all state only when that tag is
 * None.
 */
using System;
using System.Windows.Forms;

namespace EvroRix
{
    public class EvroRixMessageBox
    {

        #region Delegates
        public delegate void MessageBoxButtonClickedEventHandler(object sender, EventArgs e);
        public event MessageBoxButtonClickedEventHandler OnMessageBoxButtonClicked;
        #endregion

        #region Private Variables
        private DialogResult m_dr;
        private String m_text;
        private String m_caption;
        private MessageBoxButtons m_msgButtons;
        private MessageBoxIcon m_msgBoxIcon;
        private GlobalDefinitions.MessageBoxActionEnum m_msgActionEnum;
        #endregion

        #region Public Properties
        public String Text
        {
            get { return m_text; }
        }
        public String Caption
        {
            get { return m_caption; }
        }
        public MessageBoxButtons MessageBoxButtons
        {
            get { return m_msgButtons; }
        }
        public MessageBoxIcon MessageBoxIcon
        {
            get { return m_msgBoxIcon; }
        }
        public DialogResult DialogResult
        {
            get { return m_dr; }
            // The value is stored before handlers run so they read the new answer; the event fires
            // even when the same value is assigned again.
            private set
            {
                m_dr = value;
                if (OnMessageBoxButtonClicked != null)
                {
                    OnMessageBoxButtonClicked(this, new EventArgs());
                }
            }
        }

        public GlobalDefinitions.MessageBoxActionEnum MessageBoxActionEnum
        {
            set { m_msgActionEnum = value; }
            get { return m_msgActionEnum; }
        }
        #endregion

        public EvroRixMessageBox()
        {
            SetDefaultValues();
        }
        /// <summary>
        /// Writes the field behind DialogResult directly, so resetting never raises
        /// OnMessageBoxButtonClicked.
        /// </summary>
        public void SetDefaultValues()
        {
            m_dr = DialogResult.None;
            m_text = "";
            m_caption = "";
            m_msgButtons = MessageBoxButtons.OK;
            m_msgBoxIcon = MessageBoxIcon.None;
            m_msgActionEnum = GlobalDefinitions.MessageBoxActionEnum.None;
        }
        /// <summary>
        /// Forces the action tag to None so that a later OK() resets everything; the shown box's
        /// result is discarded, so this overload never raises the event, and caption, buttons and
        /// icon from an earlier call stay as they were.
        /// </summary>
        public void Show(String text)
        {
            m_text = text;
            m_msgActionEnum = GlobalDefinitions.MessageBoxActionEnum.None;

            if(ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
                MessageBox.Show(m_text);

        }
        /// <summary>
        /// Unlike the one-argument overload, this keeps the caller's MessageBoxActionEnum, and the
        /// clicked button is passed through the setter so handlers fire.
        /// </summary>
        public void Show(String text, String caption, MessageBoxButtons msgButtons, MessageBoxIcon msgIcon)
        {
            m_text = text;
            m_caption = caption;
            m_msgButtons = msgButtons;
            m_msgBoxIcon = msgIcon;

            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
                DialogResult =  MessageBox.Show(m_text, m_caption, m_msgButtons, m_msgBoxIcon);
        }
        public void Yes()
        {
            DialogResult = DialogResult.Yes;
        }
        public void No()
        {
           DialogResult = DialogResult.No;
        }
        /// <summary>
        /// Handlers run before the reset, so they still see the text and action; with action None,
        /// DialogResult then returns to None and Text to "".
        /// </summary>
        public void OK()
        {
            DialogResult = DialogResult.OK;
            if (m_msgActionEnum == GlobalDefinitions.MessageBoxActionEnum.None)
                SetDefaultValues();
        }
        public void Cancel()
        {
            DialogResult = DialogResult.Cancel;
        }
    }
}
