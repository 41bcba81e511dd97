/*
 * Wraps the WPF MessageBox and keeps the text, caption, buttons, icon and answer of the last
 * message as state. Each Show overload stores its arguments first. It then displays a real
 * MessageBox only when Global.ApplicationOwner is TrueBOE; for any other owner nothing is shown
 * and the result is left unchanged. Every assignment to MessageBoxResult raises
 * OnMessageBoxButtonClicked, whether it comes from a shown box or from Yes, No, OK or Cancel.
 * Reset, called by the constructor and by OK, returns every field to its default.
 */
using System;
using System.Windows;

namespace TrueBOE.Model
{
    public class TrueBOEMessageBox
    {
        public delegate void MessageBoxButtonClickedEventHandler(object sender, EventArgs e);
        /// <summary>
        /// Raised on every set of MessageBoxResult, even when the value does not change; handlers
        /// read the answer and the stored text and caption from the sender.
        /// </summary>
        public event MessageBoxButtonClickedEventHandler OnMessageBoxButtonClicked;

        MessageBoxResult m_msgBoxResult;
        string m_text;
        string m_caption;
        MessageBoxButton m_msgBoxButton;
        MessageBoxImage m_msgBoxImage;
        /// <summary>
        /// Read by OK, where only the None value makes it clear all state after answering.
        /// </summary>
        Global.MessageBoxActionEnum m_msgBoxActionEnum;

        public string Text { get { return m_text; }  }
        public string Caption { get { return m_caption; } }
        public MessageBoxButton MessageBoxButton { get { return m_msgBoxButton; } }
        public MessageBoxImage MessageBoxImage { get { return m_msgBoxImage; } }
        public Global.MessageBoxActionEnum MessageBoxActionEnum { get { return m_msgBoxActionEnum; } set { m_msgBoxActionEnum = value; } }
        /// <summary>
        /// Assigning through this setter is what notifies listeners; Reset writes m_msgBoxResult
        /// directly, so clearing the state raises no event.
        /// </summary>
        public MessageBoxResult MessageBoxResult {
            get { return m_msgBoxResult; }
            set
            {
                m_msgBoxResult = value;
                // fire an event
                if (OnMessageBoxButtonClicked != null)
                {
                    OnMessageBoxButtonClicked(this, EventArgs.Empty);
                }
            }
        }
        
        /// <summary>
        /// Defaults are empty text and caption, the OK button, no icon, result None and action
        /// None.
        /// </summary>
        public void Reset()
        {
            m_msgBoxResult = MessageBoxResult.None;
            m_text = "";
            m_caption = "";
            m_msgBoxButton = MessageBoxButton.OK;
            m_msgBoxImage = MessageBoxImage.None;
            m_msgBoxActionEnum = Global.MessageBoxActionEnum.None;
        }
        
        public TrueBOEMessageBox()
        {
            Reset();
        }

        /// <summary>
        /// The caption, buttons and icon stored from an earlier call or Reset stay as they were, so
        /// the properties may not match the box just shown.
        /// </summary>
        public void Show(string text)
        {
            m_text = text;
            switch (Global.ApplicationOwner)
            {
                case Global.ApplicationOwnerEnum.TrueBOE:
                    MessageBoxResult = MessageBox.Show(m_text);
                    break;
                default:
                    break;
            }
        }
         
        public void Show(string text, string caption, MessageBoxButton msgButtons, MessageBoxImage msgIcon) 
        {
            m_text = text;
            m_caption = caption;
            m_msgBoxButton = msgButtons;
            m_msgBoxImage = msgIcon;
            switch(Global.ApplicationOwner)
            {
                case Global.ApplicationOwnerEnum.TrueBOE:
                    MessageBoxResult = MessageBox.Show(m_text, m_caption, m_msgBoxButton, m_msgBoxImage);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// The default result is passed to the box but not stored.
        /// </summary>
        public void Show(string text, string caption, MessageBoxButton msgButtons, MessageBoxImage msgIcon, MessageBoxResult msgDefaultResult) 
        {
            m_text = text;
            m_caption = caption;
            m_msgBoxButton = msgButtons;
            m_msgBoxImage = msgIcon;
            switch (Global.ApplicationOwner)
            {
                case Global.ApplicationOwnerEnum.TrueBOE:
                    MessageBoxResult = MessageBox.Show(m_text, m_caption, m_msgBoxButton, m_msgBoxImage, msgDefaultResult);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// The owner window is only passed on to the box and is not kept.
        /// </summary>
        public void Show(Window owner, string text, string caption, MessageBoxButton msgButtons, MessageBoxImage msgIcon)
        {
            m_text = text;
            m_caption = caption;
            m_msgBoxButton = msgButtons;
            m_msgBoxImage = msgIcon;
            switch (Global.ApplicationOwner)
            {
                case Global.ApplicationOwnerEnum.TrueBOE:
                    MessageBoxResult = MessageBox.Show(owner, m_text, m_caption, m_msgBoxButton, m_msgBoxImage);
                    break;
                default:
                    break;
            }
        }

        public void Yes()
        {
            MessageBoxResult = MessageBoxResult.Yes;
        }
        public void No()
        {
            MessageBoxResult = MessageBoxResult.No;
        }
        /// <summary>
        /// Handlers run before Reset, so they still see the old Text; with action None, Text is
        /// empty and MessageBoxResult is None once OK returns.
        /// </summary>
        public void OK()
        {
            MessageBoxResult = MessageBoxResult.OK;
            switch (this.MessageBoxActionEnum)
            {
                case Global.MessageBoxActionEnum.None:
                    Reset();
                    break;
                default:
                    break;
            }
        }
        /// <summary>
        /// Unlike OK, Yes, No and Cancel leave all stored state in place.
        /// </summary>
        public void Cancel()
        {
            MessageBoxResult = MessageBoxResult.Cancel;
        }

    }
}
