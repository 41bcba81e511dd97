/*
 * Shows an image and a caption in a square user control and raises controlClicked on a left click.
 * A transparent control laid over the whole surface receives the mouse events. It turns the
 * background light blue while the pointer is over it and back to transparent when the pointer
 * leaves.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using static GalvaNo.Globals;

namespace GalvaNo
{
    public partial class SquareButtonControl : UserControl
    {
        public delegate void ControlClickedHandler(object sender, EventArgs e);
        public event ControlClickedHandler controlClicked;

        Globals.TransparentCtrl transparentControl = new Globals.TransparentCtrl();
        

        public SquareButtonControl()  
        {
            InitializeComponent();

            transparentControl.Dock = DockStyle.Fill;
            transparentControl.MouseEnter +=  new EventHandler(transparentControl_MouseEnterControl);
            transparentControl.MouseLeave +=  new EventHandler(transparentControl_MouseLeaveControl);
            transparentControl.MouseClick += transparentControl_MouseClick;

            Controls.Add(transparentControl);

            // Moved to the top of the z-order so it sits above the designer's table layout, and
            // mouse events reach it rather than the picture box or label.
            transparentControl.BringToFront();
        }

        public void SetControlValues(Image controlImage, string controlName)
        {
            // If either argument is missing, nothing changes, so the designer's placeholder
            // caption stays.
            if (controlImage == null || String.IsNullOrEmpty(controlName))
            {
                return;
            }
            pictureBoxControlImage.Image = controlImage;
            labelControlName.Text = controlName;

            labelControlName.Font = new Font(SystemFonts.MenuFont.FontFamily, 9, FontStyle.Bold);
            labelControlName.ForeColor = Color.DimGray;
        }

        #region Cross Control Events

        private void transparentControl_MouseLeaveControl(object sender, EventArgs e)
        {
            this.BackColor = Color.Transparent;
        }
        private void transparentControl_MouseEnterControl(object sender, EventArgs e)
        {
            this.BackColor = Color.LightBlue;
        }

        private void transparentControl_MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Only a left click with at least one subscriber raises the event; handlers receive
            // this control as sender and null event data.
            if (e.Button == MouseButtons.Left && controlClicked != null)
            {
                controlClicked(this, null);
            }
        }
        #endregion


    }
   
}
