/*
 * Builds the dialog's controls, then resets its action, control and finding state to defaults.
 */
using System.Windows.Forms;

namespace EvroRix {
    public partial class SaveFindingForm : Krypton.Toolkit.KryptonForm {

        public SaveFindingForm() {

            Icon = Properties.Resources.MainIcon;
            InitializeComponent();
            SetDefaultValues();
        }
    }
}
