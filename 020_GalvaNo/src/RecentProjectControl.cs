/*
 * Shows one recent-project entry as an icon, a large name line and a smaller path line, and
 * reports mouse activity on it to its owner. The constructor lays a transparent control over the
 * designer layout and routes that control's mouse events to the handlers here. It then fills the
 * labels and icon from the given Place. A click raises controlClicked with the stored Place.
 * Entering raises mouseEnter so the owner can set the highlight, and leaving clears the background
 * and drops any tooltip made on hover.
 */
#region Using Statements

using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

using static TPDotNetDll.Utility;

using GalvaNo.Properties;

#endregion

namespace GalvaNo
{
    public partial class RecentProjectControl : UserControl
    {
        #region Class Variables
        
        /// <summary>
        /// Colour for both labels; it is only stored when a non-null place is passed in.
        /// </summary>
        private Color _fontColor;
        private ToolTip _tooltip;
        /// <summary>
        /// Place shown by this entry; it stays null when the constructor receives null.
        /// </summary>
        private Place _place;

        /// <summary>
        /// To make sure the control is clickable along the entire width, adding a transparent control
        /// and adding control to it.
        /// </summary>
        private Globals.TransparentCtrl transparentControl = new Globals.TransparentCtrl();

        #endregion

        #region Constructor(s)

        public RecentProjectControl(Place place, Color fontColor)
        {
            InitializeComponent();

            transparentControl.Dock = DockStyle.Fill;
            transparentControl.MouseEnter += transparentControl_MouseEnterControl;
            transparentControl.MouseLeave += transparentControl_MouseLeaveControl;
            transparentControl.MouseClick += transparentControl_MouseClick;
            transparentControl.MouseHover += transparentControl_MouseHover;

            this.Controls.Add(transparentControl);

            // Puts the overlay above the table layout panel that InitializeComponent added, so the
            // overlay rather than the labels or picture box receives the mouse events.
            transparentControl.BringToFront();

            // Runs after InitializeComponent because it writes into the designer-created labels
            // and picture box.
            SetControlValues(place, fontColor);
        }

        #endregion

        #region Properties

        public Place Place
        {
            get { return _place; }
        }

        #endregion

        #region Delegates
        public delegate void ControlClickedHandler(object sender, RecentProjectEventArgs e);
        public delegate void MouseEnterHandler(object sender, EventArgs e);
        #endregion

        #region Events
        public event ControlClickedHandler controlClicked;
        public event MouseEnterHandler mouseEnter;
        #endregion

        #region Methods (local)

        private void SetControlValues(Place place, Color fontColor)
        {
            if (place == null)
            {
                // With no place, the designer placeholder texts stay and no icon is set.
                return;
            }

            _place = place;
            _fontColor = fontColor;

            switch (_place.Type)
            {
                case Globals.PLACE_TYPE.COMPUTER:
                    // A place on the computer gets its icon from the file extension of
                    // CompleteInformation; an extension that matches none of the three checks
                    // leaves the picture box empty, as do OTHER and UNKNOWN places.
                    var extension = System.IO.Path.GetExtension(_place.CompleteInformation);

                    if (extension == Globals.TPPRJExtension)
                    {
                        pictureBoxRecentProjects.Image = Resources.tpDoc;
                    }
                    else if (extension == TPDotNetDll.Templates.TemplateGlobals.TemplateExtension)
                    {
                        pictureBoxRecentProjects.Image = Resources.tpTemplate;
                    }
                    else if (extension == Globals.EXCELExtension || extension == Globals.OLDEXCELExtension)
                    {
                        pictureBoxRecentProjects.Image = Resources.tpExcel;
                    }

                    break;
                case Globals.PLACE_TYPE.DATABASE:
                    pictureBoxRecentProjects.Image = Resources.placeDatabase;

                    break;
                case Globals.PLACE_TYPE.OTHER:
                    break;
                case Globals.PLACE_TYPE.UNKNOWN:
                    break;
            }

            var title = _place.Identifier;

            // A Label treats a single ampersand as a mnemonic prefix, so doubling shows "R&D"
            // literally instead of as "RD" with an underlined D.
            labelProjectName.Text = title.Replace("&", "&&");
            labelProjectName.ForeColor = _fontColor;
            labelProjectName.Font = new Font(SystemFonts.MenuFont.FontFamily, 12);

            // The path is split on backslashes for display, e.g. "C:\Data\A&B" becomes "C: » Data
            // » A&&B", which shows as C: » Data » A&B.
            var path = _place.DisplayPath.Replace("&", "&&").Split('\\').ToList();

            labelProjectPath.Text = String.Join(" » ", path);
            labelProjectPath.ForeColor = _fontColor;
            labelProjectPath.Font = new Font(SystemFonts.MenuFont.FontFamily, 9);

            // Drops the tooltip reference; a new ToolTip is made on each hover.
            _tooltip = null;

            TPDotNetDll.Utility.Image.AdjustPictureBoxSize(pictureBoxRecentProjects, -1f);
        }

        #endregion

        #region Event handlers (local)

        private void transparentControl_MouseLeaveControl(object sender, EventArgs e)
        {
            // Undoes the highlight that the owner sets when it handles mouseEnter.
            this.BackColor = Color.Transparent;

            if (_tooltip != null)
            {
                _tooltip.Dispose();
            }

            _tooltip = null;
        }

        private void transparentControl_MouseEnterControl(object sender, EventArgs e)
        {
            if (mouseEnter != null)
            {
                // Passes null as the EventArgs, so handlers must not read e.
                mouseEnter(this, null);
            }
        }

        private void transparentControl_MouseClick(object sender, MouseEventArgs e)
        {
            if (controlClicked != null)
            {
                // The args carry the Place, so handlers need not cast the sender to read it.
                var args = new RecentProjectEventArgs(_place);
                controlClicked(this, args);
            }
        }

        private void transparentControl_MouseHover(object sender, EventArgs e)
        {
            // Each hover builds a new ToolTip, which the mouse-leave handler disposes; it shows
            // Place.Path, not the DisplayPath used by the label.
            _tooltip = new ToolTip();
            _tooltip.ReshowDelay = 1000;

            _tooltip.SetToolTip(transparentControl, _place.Path);
        }

        #endregion
    }
}
