/*
 * Builds the Open page. A left column lists places: recent projects, computer and, when database
 * connections are allowed, one entry per connection plus "Add a Place". A separator divides it
 * from a right panel that hosts the content for the selected place. Every place click goes through
 * SwitchControl, which disposes the current content and then either hosts a new
 * RecentProjectsControl or ComputerControl, or sends a message back for database and add-a-place
 * entries. It then highlights the matching entry. Construction starts on Recent Projects.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TPDotNetDll;

namespace GalvaNo
{
    /// <summary>
    /// Open control.
    /// </summary>
    public partial class OpenControl : UserControl
    {
        /// <summary>
        /// Instantiates a new instance of the <see cref="OpenControl"/> class.
        /// </summary>
        public OpenControl()
        {
            // Designer controls must exist before SetControlValues styles and fills them.
            InitializeComponent();

            SetControlValues();
        }

        #region Methods
        /// <summary>
        /// Sets the control values of the open control.
        /// </summary>
        private void SetControlValues()
        {
            this.panelSeparator.BackColor = Globals.SeparatorColor;

            labelOpen.Font = new Font( System.Drawing.SystemFonts.MenuFont.FontFamily, 28F );
            labelOpen.Text = Globals.GetDisplayName( 26308U, "Open" );
            AddPlaceControls();

            // This is a new PlaceSwitch; HighlightSelectedItem finds the matching entry through
            // PlaceSwitch.Equals, not by object reference.
            PlaceSwitch placeSwitch = new PlaceSwitch( Globals.PLACESWITCH.RECENTPROJECTS, Globals.GetDisplayName( 26312U, "Recent Projects" ), Globals.FILECONTROL_TYPE.OPEN );
            SwitchControl( placeSwitch );
        }
        #endregion Methods

        #region Private Methods
        /// <summary>
        /// Adds the place controls.
        /// </summary>
        private void AddPlaceControls()
        {
            List<UserControl> placeControls = new List<UserControl>();

            PlaceControl recentProjectsPlaceControl = new PlaceControl( new PlaceSwitch( Globals.PLACESWITCH.RECENTPROJECTS, Globals.GetDisplayName( 26312U, "Recent Projects" ), Globals.FILECONTROL_TYPE.OPEN ) );
            recentProjectsPlaceControl.controlClicked += new PlaceControl.ControlClickedHandler( recentProjectsPlaceControl_controlClicked );
            // Marked selected up front to match the Recent Projects content shown at start.
            recentProjectsPlaceControl.IsSelected = true;
            placeControls.Add( recentProjectsPlaceControl );

            PlaceControl computerPlaceControl = new PlaceControl( new PlaceSwitch( Globals.PLACESWITCH.COMPUTER, Globals.GetDisplayName( 25216U, "Computer" ), Globals.FILECONTROL_TYPE.OPEN ) );
            computerPlaceControl.controlClicked += new PlaceControl.ControlClickedHandler( computerPlaceControl_controlClicked );
            placeControls.Add( computerPlaceControl );

            // Database connection entries and "Add a Place" appear only when database connections
            // are allowed, and always after the computer entry.
            if( Globals.AllowDBConnections )
            {
                foreach( string name in Globals.GetConnectionNameList() )
                {
                    PlaceControl dbPlaceControl = new PlaceControl( new PlaceSwitch( Globals.PLACESWITCH.DATABASE, name, Globals.FILECONTROL_TYPE.OPEN ) );
                    dbPlaceControl.controlClicked += new PlaceControl.ControlClickedHandler( dbPlaceControl_controlClicked );
                    placeControls.Add( dbPlaceControl );
                }

                PlaceControl addPlace = new PlaceControl( new PlaceSwitch( Globals.PLACESWITCH.ADDAPLACE, Globals.GetDisplayName( 26421U, "Add a Place" ), Globals.FILECONTROL_TYPE.OPEN ) );
                addPlace.controlClicked += new PlaceControl.ControlClickedHandler( addPlaceControl_controlClicked );
                placeControls.Add( addPlace );
            }
               

            AddPlaces( placeControls );
        }

        private void addPlaceControl_controlClicked(object sender, PlaceEventArgs e)
        {
            // Each place handler ignores switches whose file control type is not OPEN; the four
            // handlers have the same body.
            if( e.PlaceSwitch.FileControlType == Globals.FILECONTROL_TYPE.OPEN )
            {
                SwitchControl( e.PlaceSwitch );
            }
        }

        private void dbPlaceControl_controlClicked(object sender, PlaceEventArgs e)
        {
            if( e.PlaceSwitch.FileControlType == Globals.FILECONTROL_TYPE.OPEN )
            {
                SwitchControl( e.PlaceSwitch );
            }
        }

        private void computerPlaceControl_controlClicked(object sender, PlaceEventArgs e)
        {
            if( e.PlaceSwitch.FileControlType == Globals.FILECONTROL_TYPE.OPEN )
            {
                SwitchControl( e.PlaceSwitch );
            }
        }

        private void recentProjectsPlaceControl_controlClicked(object sender, PlaceEventArgs e)
        {
            if( e.PlaceSwitch.FileControlType == Globals.FILECONTROL_TYPE.OPEN )
            {
                SwitchControl( e.PlaceSwitch );
            }
        }

        /// <summary>
        /// A null or empty list leaves the existing entries untouched; otherwise the column is
        /// cleared and refilled.
        /// </summary>
        private void AddPlaces(List<UserControl> placeControls)
        {
            if( placeControls == null || placeControls.Count == 0 )
            {
                return;
            }

            tableLayoutPanelOpenPlaces.Controls.Clear();
            Globals.AddControlsToTableLayoutPanel( this.tableLayoutPanelOpenPlaces, placeControls );
        }

        private void HighlightSelectedItem(PlaceSwitch placeSwitch)
        {
            if( placeSwitch == null )
            {
                return;
            }

            // Every child of the places table is cast to PlaceControl and its Tag to PlaceSwitch,
            // so only PlaceControls carrying a switch in Tag may be added there.
            foreach( Control control in tableLayoutPanelOpenPlaces.Controls )
            {
                PlaceControl placeControl = (PlaceControl)control;

                if( ( (PlaceSwitch)placeControl.Tag ).Equals( placeSwitch ) )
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

        private void SwitchControl(PlaceSwitch placeSwitch)
        {
            // Hosted content is disposed and then cleared, so each switch starts from an empty
            // panel.
            foreach( Control control in panelOpenSubControl.Controls )
            {
                control.Dispose();
            }

            this.panelOpenSubControl.Controls.Clear();
            
            switch( placeSwitch.Switch )
            {
                case Globals.PLACESWITCH.RECENTPROJECTS:
                    RecentProjectsControl recentProjectsControl = new RecentProjectsControl();
                    recentProjectsControl.Dock = DockStyle.Fill;
                    panelOpenSubControl.Controls.Add( recentProjectsControl );
                    break;
                case Globals.PLACESWITCH.COMPUTER:
                    ComputerControl computerControl = new ComputerControl( Globals.FILECONTROL_TYPE.OPEN );
                    computerControl.Dock = DockStyle.Fill;
                    panelOpenSubControl.Controls.Add( computerControl );
                    break;
                // For database and add-a-place switches the panel stays empty; only a message is
                // sent, with code 1 and the switch itself for a database entry.
                case Globals.PLACESWITCH.DATABASE:
                    DotNetMessage.SendMessageBack( DotNetMessage.DOTNETMESSAGE_OPEN, 1, placeSwitch );
                    break;
                case Globals.PLACESWITCH.ADDAPLACE:
                    DotNetMessage.SendMessageBack( DotNetMessage.DOTNETMESSAGE_ACCOUNT, 0, null );
                    break;
                // OTHER leaves the panel empty.
                case Globals.PLACESWITCH.OTHER:
                    break;
            }

            // Runs for every case, so even message-only places become the highlighted entry.
            HighlightSelectedItem( placeSwitch );
        }
        #endregion Private Methods
    }
}
