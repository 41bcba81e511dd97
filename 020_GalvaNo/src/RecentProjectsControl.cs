/*
 * Builds the recent-projects list. Each stored recent project is wrapped in a Place, and one
 * RecentProjectControl per valid place goes into a single-column table. Entering an entry
 * highlights it, and clicking it sends an open message with the place and its type.
 */
#region Using Statements

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

#endregion

namespace GalvaNo
{
    public partial class RecentProjectsControl : UserControl
    {
        public RecentProjectsControl()
        {
            InitializeComponent();
            SetControlValues();
        }

        private void SetControlValues()
        {
            var recentProjects = Globals.GetRecentProjects();

            labelRecentProjects.Text = Globals.GetDisplayName(26312, "Recent Projects");
            labelRecentProjects.Font = new Font(SystemFonts.MenuFont.FontFamily, 16);

            // A null list leaves only the heading, with an empty table.
            if (recentProjects == null)
            {
                return;
            }

            var placeList = new List<UserControl>();

            foreach (var project in recentProjects)
            {
                var place = new Place(project);

                // Invalid places are skipped without notice, so the list can be shorter than the
                // stored one.
                if (place.IsValid())
                {
                    var rpc = new RecentProjectControl(place, SystemColors.ControlText);

                    rpc.controlClicked += rpc_controlClicked;
                    rpc.mouseEnter += rpc_mouseEnter;
                    rpc.Dock = DockStyle.Fill;

                    placeList.Add(rpc);
                }
            }

            Globals.AddControlsToTableLayoutPanel(tableLayoutPanelRPC, placeList);
        }

        /// <summary>
        /// The sender is the entry itself; the entry resets its own background on mouse leave.
        /// </summary>
        private void rpc_mouseEnter(object sender, EventArgs e)
        {
            ((RecentProjectControl)sender).BackColor = Globals.ItemEnterColor;
        }

        private void rpc_controlClicked(object sender, RecentProjectEventArgs e)
        {
            // The place type goes as the numeric argument, with the Place itself as the payload.
            DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_OPEN, (uint)e.Place.Type, e.Place);
        }
    }
}
