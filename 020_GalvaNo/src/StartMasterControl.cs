/*
 * Builds the start screen. The left column lists recent projects as clickable entries, and the
 * right panel hosts a StartControl. The constructor creates the designer controls, keeps the
 * owning MasterControl, then SetControlValues sets fonts and localized text and fills both panels.
 * Clicking a recent project sends an open message through DotNetMessage, while "Open Other
 * Projects" asks the master control to switch to a FileMasterControl. The host forwards Enter and
 * Esc through the public key methods, which act only while a StartControl fills the right panel.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using static TPDotNetDll.Utility;


namespace GalvaNo
{
    public partial class StartMasterControl : UserControl
    {
        #region Data Members

        /// <summary>
        /// Owner given to the constructor and exposed read-only; the Open Other Projects click uses
        /// it to switch views.
        /// </summary>
        MasterControl _masterControl;
        #endregion

        #region Properties

        public MasterControl MasterControl
        {
            get { return _masterControl; }
        }

        #endregion

        #region Methods

        #region Constructors

        public StartMasterControl( MasterControl masterControl )
        {
            // Must run before anything else here, because the lines below set properties on
            // controls that it creates.
            this.InitializeComponent();
            _masterControl = masterControl; 

            this.panelMasterStartLeft.BackColor = Globals.BlueBackgroudColor;
           
            SetControlValues();
        }

        #endregion       
        private void SetControlValues()
        {
            this.panelSeparator.BackColor = Globals.SeparatorColor; 
              
            // Swaps the designer fonts for the system menu font family at 32, 22 and 12 points, so
            // the labels follow the system UI font.
            this.labelTruePlanner.Font = new Font( System.Drawing.SystemFonts.MenuFont.FontFamily, 32.0f );
            this.labelTruePlanner.Text = "TruePlanner";

            this.labelRecent.Font = new Font(System.Drawing.SystemFonts.MenuFont.FontFamily, 22.0f);
            this.labelRecent.Text = Globals.GetDisplayName(26422, "Recent");

            this.labelOpenOtherProjects.Font = new Font(System.Drawing.SystemFonts.MenuFont.FontFamily, 12.0f);
            this.labelOpenOtherProjects.Text = Globals.GetDisplayName(26428, "Open Other Projects");

            FillLeftPanel();
            FillRightPanel();
        }

        private void FillRightPanel()
        {
            // Clearing first keeps at most one StartControl in the panel, which EnterKeyPressed
            // and EscKeyPressed expect to find at index 0.
            panelStartMasterRight.Controls.Clear();
            StartControl sc = new StartControl(this);
            sc.Dock = DockStyle.Fill;
            this.panelStartMasterRight.Controls.Add(sc);
        }

        private void FillLeftPanel()
        {         

            // A null list leaves the recent panel empty. Paths whose Place is not valid are
            // skipped, so fewer entries than paths may appear.
            List<string> rps = Globals.GetRecentProjects();
            if( rps == null )           
                return;          
            
            List<UserControl> controls = new List<UserControl>();

            foreach (string p in rps)
            {
                Place place = new Place(p);

                if( place.IsValid() == false )
                    continue;

                RecentProjectControl rpc = new RecentProjectControl(place, System.Drawing.Color.White);
                rpc.controlClicked += new RecentProjectControl.ControlClickedHandler(this.rpc_controlClicked);
                rpc.mouseEnter += new RecentProjectControl.MouseEnterHandler( rpc_mouseEnter );

                controls.Add(rpc);                
            }

            Globals.AddControlsToTableLayoutPanel(this.tableLayoutPanelRecentProjects, controls);
        }

        private void rpc_mouseEnter(object sender, EventArgs e)
        {
            // The cast holds because this handler is attached only to RecentProjectControl
            // instances in FillLeftPanel.
            RecentProjectControl rpc = (RecentProjectControl)sender;
            rpc.BackColor = Globals.FileControlItemEnterColor;
        }

        private void rpc_controlClicked( object sender, RecentProjectEventArgs e )
        {

            // The place's Type, cast to uint, goes as the message parameter, with the Place itself
            // as the payload.
            DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_OPEN, (uint)e.Place.Type, e.Place);          
        }

        public void EnterKeyPressed()
        {
            if (this.panelStartMasterRight.Controls.Count > 0)
            {
                Control c = this.panelStartMasterRight.Controls[0];

                // An exact type match, so a subclass of StartControl would not receive the key.
                if (c.GetType() == typeof(StartControl))
                {
                    StartControl start = (StartControl)c;
                    start.EnterKeyPressed();
                }
            }
        }

        public void EscKeyPressed()
        {
            if (this.panelStartMasterRight.Controls.Count > 0 &&
                this.panelStartMasterRight.Controls[0].GetType() == typeof(StartControl))
            {
                // Esc cancels when the screen came from the File menu or the start screen is
                // turned off. Otherwise it requests a new blank project.
                if (Globals.ProjectState.IsFromFileMenu || Globals.GetShowStartScreenFlag() == false) //The user hit Esc from File-New
                {                        
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_CANCEL, 0, null);
                }
                else //Default new project
                {
                    TPDotNetDll.Templates.Template template = new TPDotNetDll.Templates.Template();
                    template.Type = TPDotNetDll.Templates.TemplateGlobals.TEMPLATE_TYPE.BLANK;
                    template.Name = Globals.GetDisplayName(25021, "Blank Project");
                    template.Title = template.Name;

                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_NEW_FROMTEMPLATE, 0, template);
                }
            }
        }

        private void labelOpenOtherProjects_MouseEnter(object sender, EventArgs e)
        {
            // Building the font with only Underline replaces the whole style, and MouseLeave sets
            // it back to Regular.
            this.labelOpenOtherProjects.Font = new System.Drawing.Font(this.labelOpenOtherProjects.Font, FontStyle.Underline);
        }

        private void labelOpenOtherProjects_MouseLeave(object sender, EventArgs e)
        {
            this.labelOpenOtherProjects.Font = new System.Drawing.Font(this.labelOpenOtherProjects.Font, FontStyle.Regular);
        }

        private void labelOpenOtherProjects_Click(object sender, EventArgs e)
        {
            // Asks the owner to replace this screen with a FileMasterControl opened in OPEN mode.
            this._masterControl.MaserControlChanged(typeof(FileMasterControl), Globals.FILECONTROL_TYPE.OPEN);
        }
        #endregion

    }
}
