/*
 * A dialog with a checked list that callers fill and read through the public list field. OK and
 * Cancel set the matching DialogResult and close the form.
 */
using System;
using System.Windows.Forms;
using Krypton.Toolkit;

namespace EvroRix
{
    public partial class AddTextPropertyForm : KryptonForm
    {
        public AddTextPropertyForm()
        {
            this.Icon = EvroRix.Properties.Resources.MainIcon;

            InitializeComponent();

            SetDefaultValues();
        }

        /// <summary>
        /// Empties the list so a caller can refill it before each showing.
        /// </summary>
        public void SetDefaultValues()
        {
            kryptonCheckedListAddMore.Items.Clear();
        }

        private void addPropCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void addPropOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
