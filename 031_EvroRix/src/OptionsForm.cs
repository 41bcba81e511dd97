/*
 * Shows the shared application options in a property grid and saves them when the form closes:
 * window bounds, then visible options, then ApplyChanges. ShowDialog and Close hide the base
 * methods with new, so they only take effect through an OptionsForm reference. Both act only when
 * the application owner is EvroRix; for any other owner Close runs the save logic without closing
 * the window.
 */
using System;
using System.Windows.Forms;

namespace EvroRix {

    public partial class OptionsForm : Krypton.Toolkit.KryptonForm {

        public OptionsForm() {

            Icon = Properties.Resources.MainIcon;
            InitializeComponent();
            // SetDefaultValues needs the grid that InitializeComponent creates, so it must run
            // second.
            SetDefaultValues();
        }

        public void SetDefaultValues()
        {
            propertyGridKB.SelectedObject = ApplicationSpace.ApplicationOptions;
            ApplicationSpace.ApplicationOptions.LoadCurrentWindowPositionAndSize(this);
        }

        public PropertyGrid PropertyGrid {
            get { return propertyGridKB; }
        }

        private void OptionsForm_Load(object sender, EventArgs e) {

        }

        private void OptionsForm_FormClosing(object sender, FormClosingEventArgs e) {
            CloseLogic();
        }

        private void OptionsForm_FormClosed(object sender, FormClosedEventArgs e) {

        }

        public new void ShowDialog()
        {
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                base.ShowDialog();
            }
        }

        public new void Close()
        {
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                base.Close();
            }
            else
            {
                CloseLogic();
            }
        }

        private void CloseLogic()
        {
            ApplicationSpace.ApplicationOptions.SaveCurrentWindowPositionAndSize(this);
            ApplicationSpace.ApplicationOptions.SaveVisibleOptions();
            ApplicationSpace.ApplicationOptions.ApplyChanges();
        }
    }
}
