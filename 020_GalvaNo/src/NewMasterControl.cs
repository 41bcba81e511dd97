/*
 * Shows either a StartControl or, once a template Selection is given, a SearchControl in its
 * panel, rebuilding and disposing the child on every switch. Enter goes to the current child. Esc
 * either sends a cancel message back to the host or asks the owning MasterControl to show the
 * start screen.
 */
using System.Drawing;
using System.Windows.Forms;

namespace GalvaNo
{	
	public partial class NewMasterControl : UserControl
	{
		MasterControl _masterControl;

		#region Constructors

		public NewMasterControl(MasterControl masterControl)
		{	
			InitializeComponent();

			_masterControl = masterControl;

			// Replaces the designer font with the system menu font family at 28 points.
			this.labelNew.Font = new System.Drawing.Font(SystemFonts.MenuFont.FontFamily, 28);
			this.labelNew.Text = Globals.GetDisplayName(26313, "New");

			Initialize();
		}	

		#endregion Constructors
	
		public void Initialize()
		{			
			this.SwitchControls(null);
		}		

		public void EnterKeyPressed()
		{			
			if (this.panelNewMasterControl.Controls.Count > 0)
			{
				Control masterControl = this.panelNewMasterControl.Controls[0];

				if (masterControl.GetType() == typeof(StartControl))
				{
					((StartControl)masterControl).EnterKeyPressed();
				}
				else if (masterControl.GetType() == typeof(SearchControl))
				{
					((SearchControl)masterControl).EnterKeyPressed();
				}					
			}
		}

		public void EscKeyPressed()
		{
			// Esc cancels back to the host when the project state came from the file menu or the
			// start screen is turned off; otherwise it returns to StartMasterControl.
			if (Globals.ProjectState.IsFromFileMenu || !Globals.GetShowStartScreenFlag())
				DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_CANCEL, 0, null);		
			else
				_masterControl.MaserControlChanged(typeof (StartMasterControl), Globals.FILECONTROL_TYPE.UNKNOWN);
		}	
		
		public void SwitchControls(TPDotNetDll.Templates.Selection selection)
		{
			// The selected template title is cleared on every switch, including a switch that
			// shows a new search.
			Globals.CurrentlySelectedTemplateTitle = "";

			// The snapshot keeps the old children so they can be disposed after Clear has emptied
			// the panel; unlike MasterControl, nothing here is cached.
			Control[] oldControls = new Control[this.panelNewMasterControl.Controls.Count];
			this.panelNewMasterControl.Controls.CopyTo(oldControls, 0);
			this.panelNewMasterControl.Controls.Clear();
			foreach (Control oldControl in oldControls)
				oldControl.Dispose();

			// Get the start control
			if (selection == null)
			{
				StartControl startControl = new StartControl(this);
				startControl.Dock = DockStyle.Fill;
                panelNewMasterControl.Controls.Add(startControl);
                return;
			}

            // Get the search control
            SearchControl searchControl = new SearchControl(this);
            searchControl.Selection = selection;
            searchControl.Dock = DockStyle.Fill;
            panelNewMasterControl.Controls.Add(searchControl);
		}

		/// <summary>
		/// Forwards the notice only while a StartControl is the panel's first child.
		/// </summary>
		public void TemplateDownloaded()
		{			
			if (this.panelNewMasterControl.Controls.Count == 0 ||
				this.panelNewMasterControl.Controls[0].GetType() != typeof(StartControl))
				return;

			((StartControl)panelNewMasterControl.Controls[0]).TemplateDownloaded();
		}
	}
}
