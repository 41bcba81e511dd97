/*
 * Shows one recent folder as a two-line tile, with the folder name above and its DisplayPath
 * below, where path parts are joined by » separators. Mouse handling works like the one-line
 * recent folder tile. A transparent overlay takes the tile's input, hovering builds a tooltip with
 * the folder's Path after one second, leaving clears the highlight and that tooltip, and a click
 * raises controlClicked with a FolderEventArgs for the folder.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

using GalvaNo.Properties;
using static TPDotNetDll.Utility;

namespace GalvaNo
{
	public class RecentFolderDetailControl : UserControl
	{
        public delegate void ControlClickedHandler(object sender, FolderEventArgs e);
        public event ControlClickedHandler controlClicked;

        /// <summary>
        /// Created on each hover and disposed on mouse leave, so it is null between a leave and the
        /// next hover.
        /// </summary>
        private ToolTip _tooltip;

		private ComputerFolder _computerFolder;
		public ComputerFolder ComputerFolder
		{
			get { return _computerFolder; }
		}

        private Globals.TransparentCtrl transparentControl = new Globals.TransparentCtrl();

		public RecentFolderDetailControl(ComputerFolder folder)
		{
            this.InitializeComponent();

            if (transparentControl != null)
            {
                transparentControl.Dock = DockStyle.Fill;
                transparentControl.MouseEnter += new EventHandler(transparentControl_MouseEnterControl);
                transparentControl.MouseLeave += new EventHandler(transparentControl_MouseLeaveControl);
                transparentControl.MouseClick += new MouseEventHandler(transparentControl_MouseClick);
                transparentControl.MouseHover += new EventHandler(transparentControl_MouseHover);
                this.Controls.Add(transparentControl);
                transparentControl.BringToFront();
            }

			// A null folder leaves _computerFolder null and both labels at their placeholder text.
			SetControlValues(folder);
		}

		private void SetControlValues(ComputerFolder computerFolder)
		{
			if (computerFolder == null)
				return;
			_computerFolder = computerFolder;

			this.labelFolderName.Text = _computerFolder.Name;
            // The name at 12 points and the path at 9 points, both in the system menu font family,
            // replace the designer fonts.
            this.labelFolderName.Font = new Font(SystemFonts.MenuFont.FontFamily, 12);

            // Convert the path so that it looks like:
            // C:\Users\Administrator\Desktop\Templates -> C: » Users » Administrator » Desktop » Templates
            List<string> paths = _computerFolder.DisplayPath.Split('\\').ToList();
            // Each backslash becomes " » ". For example, C:\Temp\ splits into "C:", "Temp" and "",
            // giving "C: » Temp » " with a trailing separator. A path with no backslash is shown
            // unchanged.
            this.labelFolderPath.Text = string.Join(" » ", paths);
            this.labelFolderPath.Font = new Font(SystemFonts.MenuFont.FontFamily, 9);

			// tooltip
			_tooltip = null;

			TPDotNetDll.Utility.Image.AdjustPictureBoxSize(pictureBoxRecentFolder);
		}

		private void transparentControl_MouseLeaveControl(Object sender, EventArgs e)
		{
			this.BackColor = Color.Transparent;
			if (_tooltip != null)
				_tooltip.Dispose();
			_tooltip = null;
		}

		private void transparentControl_MouseEnterControl(Object sender, EventArgs e)
		{
			this.BackColor = Globals.ItemEnterColor;
		}

		/// <summary>
		/// Passes whatever _computerFolder holds, which is null if the tile was built without a
		/// folder.
		/// </summary>
		private void transparentControl_MouseClick(Object sender, MouseEventArgs e)
		{
            // Raise event to caller
            if (controlClicked != null)
            {
                FolderEventArgs args = new FolderEventArgs(_computerFolder);
                controlClicked(this, args);
            }
        }

        private void transparentControl_MouseHover(object sender, EventArgs e)
        {
			// Bound to the overlay, because that is the control under the pointer. It shows Path,
			// not the DisplayPath used in the label.
			_tooltip = new ToolTip();
			_tooltip.InitialDelay = 1000;         
			_tooltip.SetToolTip(transparentControl, _computerFolder.Path);
        }

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanelRecentFolder;
		private System.Windows.Forms.PictureBox pictureBoxRecentFolder;
		private System.Windows.Forms.Label labelFolderName;
		private System.Windows.Forms.Label labelFolderPath;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Three rows of 16, 6 and 20 pixels. The name spans the first two rows beside the 16-pixel
		/// icon, and the path fills the third. Both labels end long text with an ellipsis.
		/// </summary>
		private void InitializeComponent()
		{
			this.tableLayoutPanelRecentFolder = new System.Windows.Forms.TableLayoutPanel();
			this.pictureBoxRecentFolder = new System.Windows.Forms.PictureBox();
			this.labelFolderName = new System.Windows.Forms.Label();
			this.labelFolderPath = new System.Windows.Forms.Label();
			this.tableLayoutPanelRecentFolder.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxRecentFolder)).BeginInit();
			this.SuspendLayout();
			// 
			// tableLayoutPanelRecentFolder
			// 
			this.tableLayoutPanelRecentFolder.ColumnCount = 2;
			this.tableLayoutPanelRecentFolder.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 16F));
			this.tableLayoutPanelRecentFolder.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanelRecentFolder.Controls.Add(this.pictureBoxRecentFolder, 0, 0);
			this.tableLayoutPanelRecentFolder.Controls.Add(this.labelFolderName, 1, 0);
			this.tableLayoutPanelRecentFolder.Controls.Add(this.labelFolderPath, 1, 2);
			this.tableLayoutPanelRecentFolder.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tableLayoutPanelRecentFolder.Location = new System.Drawing.Point(0, 0);
			this.tableLayoutPanelRecentFolder.Name = "tableLayoutPanelRecentFolder";
			this.tableLayoutPanelRecentFolder.RowCount = 3;
			this.tableLayoutPanelRecentFolder.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16F));
			this.tableLayoutPanelRecentFolder.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 6F));
			this.tableLayoutPanelRecentFolder.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.tableLayoutPanelRecentFolder.Size = new System.Drawing.Size(498, 40);
			this.tableLayoutPanelRecentFolder.TabIndex = 0;
			// 
			// pictureBoxRecentFolder
			// 
			this.pictureBoxRecentFolder.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pictureBoxRecentFolder.Image = global::GalvaNo.Properties.Resources.folder_16x16;
			this.pictureBoxRecentFolder.Location = new System.Drawing.Point(0, 0);
			this.pictureBoxRecentFolder.Margin = new System.Windows.Forms.Padding(0);
			this.pictureBoxRecentFolder.Name = "pictureBoxRecentFolder";
			this.pictureBoxRecentFolder.Size = new System.Drawing.Size(16, 16);
			this.pictureBoxRecentFolder.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pictureBoxRecentFolder.TabIndex = 0;
			this.pictureBoxRecentFolder.TabStop = false;
			// 
			// labelFolderName
			// 
			this.labelFolderName.AutoEllipsis = true;
			this.labelFolderName.Dock = System.Windows.Forms.DockStyle.Fill;
			this.labelFolderName.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.labelFolderName.Location = new System.Drawing.Point(23, 0);
			this.labelFolderName.Margin = new System.Windows.Forms.Padding(7, 0, 3, 3);
			this.labelFolderName.Name = "labelFolderName";
			this.tableLayoutPanelRecentFolder.SetRowSpan(this.labelFolderName, 2);
			this.labelFolderName.Size = new System.Drawing.Size(472, 19);
			this.labelFolderName.TabIndex = 1;
			this.labelFolderName.Text = "Folder Name";
			this.labelFolderName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// labelFolderPath
			// 
			this.labelFolderPath.AutoEllipsis = true;
			this.labelFolderPath.Dock = System.Windows.Forms.DockStyle.Fill;
			this.labelFolderPath.Location = new System.Drawing.Point(23, 22);
			this.labelFolderPath.Margin = new System.Windows.Forms.Padding(7, 0, 3, 3);
			this.labelFolderPath.Name = "labelFolderPath";
			this.labelFolderPath.Size = new System.Drawing.Size(472, 17);
			this.labelFolderPath.TabIndex = 2;
			this.labelFolderPath.Text = "Folder Path";
			// 
			// RecentFolderDetailControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.tableLayoutPanelRecentFolder);
			this.Margin = new System.Windows.Forms.Padding(10, 3, 3, 10);
			this.Name = "RecentFolderDetailControl";
			this.Size = new System.Drawing.Size(498, 40);
			this.tableLayoutPanelRecentFolder.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxRecentFolder)).EndInit();
			this.ResumeLayout(false);
		}
    }
}
