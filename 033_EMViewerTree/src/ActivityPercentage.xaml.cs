/*
 * Shows a small dialog that asks for a percentage, prefilled with 100 and fully selected so typing
 * replaces it. The Enter button or the Return key clears UserCanceled and closes the window.
 * Window_Closing then parses the text into PercentValue, or keeps the window open if the text is
 * not a number. UserCanceled starts true, so any other close, such as Cancel or the title bar,
 * sets PercentValue to -1. Callers read PercentValue and UserCanceled once the window has closed.
 */
using System;
using System.Windows;
using System.Windows.Input;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for ActivityPercentage.xaml
    /// </summary>
    public partial class ActivityPercentage : Window
    {
        public ActivityPercentage(Window owner)
        {
            InitializeComponent();

            ActPer_Enter.IsEnabled = true;
            ActPer_Cancel.IsEnabled = true;

            ActPer_Percentage.Text = "100";
            ActPer_Percentage.CaretIndex = ActPer_Percentage.Text.Length;
            ActPer_Percentage.Focus();
            // Starts as canceled so that only the Enter and Return paths count as a confirmed
            // value.
            UserCanceled = true;
            this.Owner = owner;
            // Runs after the caret placement, so the whole "100" ends up selected and the first
            // keystroke overwrites it.
            ActPer_Percentage.SelectAll();
        }

        public double PercentValue { get; set; }

        public bool UserCanceled { get; set; }

        private void Window_Closed(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Once UserCanceled is false, text that does not parse as a double keeps the window open.
        /// The flag is then set back to true, so a later Cancel or title-bar close reports -1.
        /// </summary>
        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (!UserCanceled)
            {
                double outVal = 0;
                if (!double.TryParse(ActPer_Percentage.Text, out outVal))
                {
                    e.Cancel = true;
                    UserCanceled = true;
                }
                // When parsing fails, outVal is 0, so PercentValue holds 0 while the window stays
                // open.
                PercentValue = outVal;
            }
            else
            {
                // -1 is the value callers see for a canceled dialog.
                PercentValue = -1;
            }
        }

        private void ActPer_Enter_Click(object sender, RoutedEventArgs e)
        {
            UserCanceled = false;
            this.Close();
        }

        private void ActPer_Cancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void ActPer_Percentage_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
        {

        }

        private void ActPer_Percentage_KeyUp(object sender, KeyEventArgs e)
        {
            // Acts the same as the Enter button, so pressing Return in the text box submits the
            // value through Window_Closing.
            if (e.Key==Key.Return)
            {
                UserCanceled = false;
                this.Close();
            }

        }
    }
}
