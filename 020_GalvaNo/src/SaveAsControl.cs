/*
 * Builds the Save As page, with a column of place entries on the left and a panel on the right for
 * the chosen place. The constructor adds the entries, selects the Computer place, and then enables
 * or disables the entries from the project state. Clicking an entry calls SwitchControl. It
 * disposes the panel's current content, then either shows a ComputerControl or sends a message for
 * database and add-a-place entries, and finally marks the clicked entry as selected.
 */
#region Using Statements

using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

#endregion

namespace GalvaNo
{
    public partial class SaveAsControl : UserControl
    {
        public SaveAsControl()
        {
            InitializeComponent();
            SetControlValues();
            // Must follow SetControlValues, because it walks the entries that AddPlaceControls
            // puts in the table; called earlier it would find none.
            EnableDisablePlaceControls();
        }

        #region Methods (new)

        /// <summary>
        /// To set the values on the control
        /// </summary>
        private void SetControlValues()
        {
            // Entries must exist before SwitchControl runs below, since HighlightSelectedItem
            // walks them to mark the selection.
            AddPlaceControls();

            labelSaveAs.Font = new Font(SystemFonts.MenuFont.FontFamily, 28);
            labelSaveAs.Text = Globals.GetDisplayName(26309, "Save As");

            // The Computer entry is highlighted only if its tag Equals this separate object, which
            // depends on how PlaceSwitch defines equality.
            var placeSwitch = new PlaceSwitch(Globals.PLACESWITCH.COMPUTER, Globals.GetDisplayName(25219, "Computer"), Globals.FILECONTROL_TYPE.SAVEAS);

            SwitchControl(placeSwitch);
        }

        private void AddPlaceControls()
        {
            var placeControlList = new List<UserControl>();

            // The Computer entry is always added first; with database connections off it is the
            // only entry.
            var computerPlaceControl = new PlaceControl(new PlaceSwitch(Globals.PLACESWITCH.COMPUTER,
                                                                        Globals.GetDisplayName(25219, "Computer"),
                                                                        Globals.FILECONTROL_TYPE.SAVEAS));

            computerPlaceControl.controlClicked += computerPlaceControl_controlClicked;
            placeControlList.Add(computerPlaceControl);

            // Check if database connections are allowed
            if (Globals.AllowDBConnections)
            {
                // Add a control for each connection
                foreach (var connection in Globals.GetConnectionNameList())
                {
                    // Entries follow in connection-name order, and Add a Place comes last.
                    var dbPlaceControl = new PlaceControl(new PlaceSwitch(Globals.PLACESWITCH.DATABASE,
                                                                          connection,
                                                                          Globals.FILECONTROL_TYPE.SAVEAS));

                    dbPlaceControl.controlClicked += dbPlaceControl_controlClicked;
                    placeControlList.Add(dbPlaceControl);
                }

                // Add the Add a Place control
                var addAPlacePlaceControl = new PlaceControl(new PlaceSwitch(Globals.PLACESWITCH.ADDAPLACE,
                                                                             Globals.GetDisplayName(26421, "Add a Place"),
                                                                             Globals.FILECONTROL_TYPE.SAVEAS));

                addAPlacePlaceControl.controlClicked += addPlaceControl_controlClicked;
                placeControlList.Add(addAPlacePlaceControl);
            }

            AddPlaces(placeControlList);
        }

        private void addPlaceControl_controlClicked(object sender, PlaceEventArgs e)
        {
            // Only Save As switches are acted on; the three click handlers share this check and
            // ignore any other file-control type.
            if (e.PlaceSwitch.FileControlType == Globals.FILECONTROL_TYPE.SAVEAS)
            {
                SwitchControl(e.PlaceSwitch);
            }
        }

        private void dbPlaceControl_controlClicked(object sender, PlaceEventArgs e)
        {
            if (e.PlaceSwitch.FileControlType == Globals.FILECONTROL_TYPE.SAVEAS)
            {
                SwitchControl(e.PlaceSwitch);
            }
        }

        private void computerPlaceControl_controlClicked(object sender, PlaceEventArgs e)
        {
            if (e.PlaceSwitch.FileControlType == Globals.FILECONTROL_TYPE.SAVEAS)
            {
                SwitchControl(e.PlaceSwitch);
            }
        }

        private void EnableDisablePlaceControls()
        {
            // Enable or disable controls
            foreach (var control in tableLayoutPanelSaveAsPlaces.Controls)
            {
                // Assumes every child of the table is a PlaceControl whose Tag is a PlaceSwitch;
                // any other child makes the cast throw.
                var placeControl = (PlaceControl)control;
                var placeSwitch = (PlaceSwitch)placeControl.Tag;

                // With no open project every entry is disabled. With one open, a database entry is
                // enabled only if its name equals the current connection name, and all other
                // entries are enabled. For example, on connection "Main", the "Main" entry,
                // Computer and Add a Place are enabled, and other connections are disabled.
                if (Globals.ProjectState.IsOpened)
                {
                    if (placeSwitch.Switch == Globals.PLACESWITCH.DATABASE)
                    {
                        if (placeSwitch.PlaceName == Globals.ProjectState.CurrentConnectionName)
                        {
                            placeControl.Enabled = true;
                        }
                        else
                        {
                            placeControl.Enabled = false;
                        }
                    }
                    else
                    {
                        placeControl.Enabled = true;
                    }
                }
                else
                {
                    placeControl.Enabled = false;
                }
            }
        }

        /// <summary>
        /// To add all the places to the control
        /// </summary>
        /// <param name="placeControls">collection of place controls</param>
        private void AddPlaces(List<UserControl> placeControls)
        {
            // A null or empty list leaves the current entries in place.
            if (placeControls == null || placeControls.Count == 0)
            {
                return;
            }

            // Clearing first keeps repeated calls from adding the same entries twice.
            tableLayoutPanelSaveAsPlaces.Controls.Clear();

            Globals.AddControlsToTableLayoutPanel(tableLayoutPanelSaveAsPlaces, placeControls);
        }

        private void HighlightSelectedItem(PlaceSwitch placeSwitch)
        {
            if (placeSwitch == null)
            {
                return;
            }

            foreach (var control in tableLayoutPanelSaveAsPlaces.Controls)
            {
                var placeControl = (PlaceControl)control;
                var tag = (PlaceSwitch)placeControl.Tag;

                // Selection flag and background colour are set together, and every non-matching
                // entry is reset, so only matching entries look selected.
                if (tag.Equals(placeSwitch))
                {
                    placeControl.IsSelected = true;
                    placeControl.BackColor = Globals.ItemSelectedColor;
                }
                else
                {
                    placeControl.IsSelected = false;
                    placeControl.BackColor = Color.Transparent;
                }
            }
        }

        /// <summary>
        /// To switch the control on screen
        /// </summary>
        /// <param name="placeSwitch">place which was clicked</param>
        private void SwitchControl(PlaceSwitch placeSwitch)
        {
            if (placeSwitch == null)
            {
                return;
            }

            // Controls.Clear only removes children, so they are disposed here first to release
            // them.
            foreach (var control in panelSaveAsSubControl.Controls)
            {
                if (control is Control)
                {
                    ((Control)control).Dispose();
                }
            }

            panelSaveAsSubControl.Controls.Clear();

            // Only COMPUTER fills the panel. DATABASE sends the PlaceSwitch back, ADDAPLACE sends
            // a message with no payload, and OTHER does nothing, so in those cases the panel stays
            // empty.
            switch (placeSwitch.Switch)
            {
                case Globals.PLACESWITCH.COMPUTER:
                    var computerControl = new ComputerControl(Globals.FILECONTROL_TYPE.SAVEAS);
                    computerControl.Dock = DockStyle.Fill;
                    
                    panelSaveAsSubControl.Controls.Add(computerControl);
                    break;
                case Globals.PLACESWITCH.DATABASE:
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_SAVEAS,
                                                  1,
                                                  placeSwitch);
                    break;
                case Globals.PLACESWITCH.ADDAPLACE:
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_ACCOUNT, 0, null);
                    break;
                case Globals.PLACESWITCH.OTHER:
                    break;
            }
            
            // The highlight follows the click for every switch kind, including those that only
            // send a message.
            HighlightSelectedItem(placeSwitch);
        }

        #endregion
    }
}
