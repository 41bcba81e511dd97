/*
 * Shows one place entry as a tile with an icon and a name taken from a PlaceSwitch, and reports
 * clicks on it. The constructor builds the designer layout, lays a transparent overlay over it,
 * then fills the tile from the PlaceSwitch, which stays in Tag for later reads. Hover colouring
 * and clicks come from the overlay's mouse events, and those handlers return at once while
 * _isSelected is true. Turning Enabled off greys the label and swaps the computer and database
 * icons for their disabled versions.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Text;
using System.Windows.Forms;
using System.Diagnostics;

using GalvaNo.Properties;
using static TPDotNetDll.Utility;

namespace GalvaNo
{
	public class PlaceControl : UserControl
	{
		/// <summary>
		/// Set by callers through IsSelected to freeze the tile. While true, the hover and click
		/// handlers return early, so the background is left as it is and no click is reported.
		/// </summary>
		private bool _isSelected;

        public delegate void ControlClickedHandler(object sender, PlaceEventArgs e);
		/// <summary>
		/// Raised on click with the tile as sender and its PlaceSwitch in the args. It is not
		/// raised while the tile is selected, when Tag is null, or when nothing is subscribed.
		/// </summary>
		public event ControlClickedHandler controlClicked;
        public bool IsSelected
        {
            get { return _isSelected; }
            set { _isSelected = value; }
        }

        private Globals.TransparentCtrl transparentControl = new Globals.TransparentCtrl();

		public PlaceControl(PlaceSwitch placeSwitch)
		{
            this.InitializeComponent();

            if (transparentControl != null)
            {
                transparentControl.Dock = DockStyle.Fill;
                transparentControl.MouseEnter += new EventHandler(transparentControl_MouseEnterControl);
                transparentControl.MouseLeave += new EventHandler(transparentControl_MouseLeaveControl);
                transparentControl.MouseClick += new MouseEventHandler(transparentControl_MouseClick);
                this.Controls.Add(transparentControl);
                transparentControl.BringToFront();
            }

			// With a null placeSwitch this returns early. Tag then stays null and the label keeps
			// its designer text, so clicks raise nothing.
			SetControlValues(placeSwitch);
		}

		private void SetControlValues(PlaceSwitch placeSwitch)
		{
			if (placeSwitch == null)
				return;

            _isSelected = false;
			// Remember the Link
			Tag = placeSwitch;
			
            // Set Image

            if (placeSwitch.Switch == Globals.PLACESWITCH.ADDAPLACE)
            {
                this.pictureBoxPlace.Image = Resources.placeAdd;
            }
			else if (placeSwitch.Switch == Globals.PLACESWITCH.RECENTPROJECTS)
			{
				this.pictureBoxPlace.Image = Resources.tpDoc;
			}
			else if (placeSwitch.Switch == Globals.PLACESWITCH.COMPUTER)
			{
				this.pictureBoxPlace.Image = Resources.placeComputer;
			}
			else if (placeSwitch.Switch == Globals.PLACESWITCH.DATABASE)
			{
				this.pictureBoxPlace.Image = Resources.placeDatabase;
			}
			else
				this.pictureBoxPlace.Image = Resources.tpDoc;

			// Set Label
			labelPlace.Text = placeSwitch.PlaceName;
            // Replaces the designer font with the system menu font family at 12 points.
            labelPlace.Font = new Font(SystemFonts.MenuFont.FontFamily, 12);
			// Runs after the image is chosen, so the helper sees the final image.
			TPDotNetDll.Utility.Image.AdjustPictureBoxSize(pictureBoxPlace);
		}

		public PlaceSwitch GetPlaceSwitch()
		{
			// Tag is only set by SetControlValues, so this returns null for a tile built without a
			// PlaceSwitch.
			if (Tag == null)
				return null;
			else
				return (PlaceSwitch)Tag;
		}

		private void transparentControl_MouseLeaveControl(Object sender, EventArgs e)
		{
            if (_isSelected) { return; }

            this.BackColor = Color.Transparent;
        }

        private void transparentControl_MouseEnterControl(Object sender, EventArgs e)
		{
            if (_isSelected) { return; }

            this.BackColor = Globals.ItemEnterColor;
        }

		private void transparentControl_MouseClick(Object sender, MouseEventArgs e)
		{
            if (_isSelected) { return; }

            if (Tag != null)
			{
				PlaceSwitch placeSwitch = (PlaceSwitch)Tag;
				if (controlClicked != null)
				{
					PlaceEventArgs args = new PlaceEventArgs(placeSwitch);
					controlClicked(this, args);
				}
			}
		}

		/// <summary>
		/// Keeps the look in step with Enabled. For example, a DATABASE tile turned off gets grey
		/// text and placeDatabaseDisabled, and turned on again gets ControlText and placeDatabase.
		/// Other switch kinds keep their image either way.
		/// </summary>
		private void PlaceControl_EnabledChanged(object sender, EventArgs e)
		{
			PlaceSwitch placeSwitch = null;

			if (Tag != null)
			{
				placeSwitch = (PlaceSwitch)Tag;
				if (Enabled)
				{
					labelPlace.ForeColor = SystemColors.ControlText;
					if (placeSwitch.Switch == Globals.PLACESWITCH.COMPUTER)
					{
						pictureBoxPlace.Image = Resources.placeComputer;
					}
					else if (placeSwitch.Switch == Globals.PLACESWITCH.DATABASE)
					{
						pictureBoxPlace.Image = Resources.placeDatabase;
					}
				}
				else
				{
					labelPlace.ForeColor = Color.Gray;
					if (placeSwitch.Switch == Globals.PLACESWITCH.COMPUTER)
					{
						pictureBoxPlace.Image = Resources.placeComputerDisabled;
					}
					else if (placeSwitch.Switch == Globals.PLACESWITCH.DATABASE)
					{
						pictureBoxPlace.Image = Resources.placeDatabaseDisabled;
					}
					// Drops any hover colour left by MouseEnter.
					this.BackColor = Color.Transparent;
				}
				TPDotNetDll.Utility.Image.AdjustPictureBoxSize(pictureBoxPlace);
			}
		}

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelPlaceControl;
		private System.Windows.Forms.Label labelPlace;
		private System.Windows.Forms.PictureBox pictureBoxPlace;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds a single-row table with a fixed 40-pixel icon column, where the image is centred,
		/// and a label column that takes the rest. It also wires EnabledChanged.
		/// </summary>
		private void InitializeComponent()
		{
			this.tableLayoutPanelPlaceControl = new System.Windows.Forms.TableLayoutPanel();
			this.labelPlace = new System.Windows.Forms.Label();
			this.pictureBoxPlace = new System.Windows.Forms.PictureBox();
			this.tableLayoutPanelPlaceControl.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxPlace)).BeginInit();
			this.SuspendLayout();
			// 
			// tableLayoutPanelPlaceControl
			// 
			this.tableLayoutPanelPlaceControl.BackColor = System.Drawing.Color.Transparent;
			this.tableLayoutPanelPlaceControl.ColumnCount = 2;
			this.tableLayoutPanelPlaceControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40F));
			this.tableLayoutPanelPlaceControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanelPlaceControl.Controls.Add(this.labelPlace, 1, 0);
			this.tableLayoutPanelPlaceControl.Controls.Add(this.pictureBoxPlace, 0, 0);
			this.tableLayoutPanelPlaceControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tableLayoutPanelPlaceControl.Location = new System.Drawing.Point(0, 0);
			this.tableLayoutPanelPlaceControl.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
			this.tableLayoutPanelPlaceControl.Name = "tableLayoutPanelPlaceControl";
			this.tableLayoutPanelPlaceControl.RowCount = 1;
			this.tableLayoutPanelPlaceControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanelPlaceControl.Size = new System.Drawing.Size(285, 46);
			this.tableLayoutPanelPlaceControl.TabIndex = 0;
			// 
			// labelPlace
			// 
			this.labelPlace.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.labelPlace.AutoSize = true;
			this.labelPlace.BackColor = System.Drawing.Color.Transparent;
			this.labelPlace.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.labelPlace.Location = new System.Drawing.Point(50, 13);
			this.labelPlace.Margin = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.labelPlace.Name = "labelPlace";
			this.labelPlace.Size = new System.Drawing.Size(48, 20);
			this.labelPlace.TabIndex = 0;
			this.labelPlace.Text = "Place";
			// 
			// pictureBoxPlace
			// 
			this.pictureBoxPlace.BackColor = System.Drawing.Color.Transparent;
			this.pictureBoxPlace.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pictureBoxPlace.Location = new System.Drawing.Point(3, 3);
			this.pictureBoxPlace.Name = "pictureBoxPlace";
			this.pictureBoxPlace.Size = new System.Drawing.Size(34, 40);
			this.pictureBoxPlace.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			this.pictureBoxPlace.TabIndex = 1;
			this.pictureBoxPlace.TabStop = false;
			// 
			// PlaceControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoScroll = true;
			this.Controls.Add(this.tableLayoutPanelPlaceControl);
			this.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
			this.Name = "PlaceControl";
			this.Size = new System.Drawing.Size(285, 46);
			this.EnabledChanged += new System.EventHandler(this.PlaceControl_EnabledChanged);
			this.tableLayoutPanelPlaceControl.ResumeLayout(false);
			this.tableLayoutPanelPlaceControl.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxPlace)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
