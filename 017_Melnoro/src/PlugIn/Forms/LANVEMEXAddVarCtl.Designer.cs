using System;
using System.Windows.Forms;

namespace Melnoro.PlugIn.Forms
{
	partial class LANVEMEXAddVarCtl
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.TextBox textBox;
		private ImageList imageList;
		private LANVEMEXVarStateComboBox comboBox;
		private System.Windows.Forms.Timer closeTimer;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LANVEMEXAddVarCtl));
			this.textBox = new System.Windows.Forms.TextBox();
			this.imageList = new System.Windows.Forms.ImageList(this.components);
			this.closeTimer = new System.Windows.Forms.Timer(this.components);
			this.comboBox = new Melnoro.PlugIn.Forms.LANVEMEXVarStateComboBox();
			this.SuspendLayout();
			// 
			// textBox
			// 
			this.textBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.textBox.Location = new System.Drawing.Point(0, 0);
			this.textBox.Margin = new System.Windows.Forms.Padding(3, 3, 1, 3);
			this.textBox.Name = "textBox";
			this.textBox.Size = new System.Drawing.Size(348, 20);
			this.textBox.TabIndex = 0;
			this.textBox.MouseDown += new System.Windows.Forms.MouseEventHandler(this.textBox_MouseDown);
			this.textBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
			this.textBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.textBox_KeyDown);
			// 
			// imageList
			// 
			this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
			this.imageList.TransparentColor = System.Drawing.Color.Transparent;
			this.imageList.Images.SetKeyName(0, "input");
			this.imageList.Images.SetKeyName(1, "output");
			this.imageList.Images.SetKeyName(2, "group");
			// 
			// closeTimer
			// 
			this.closeTimer.Enabled = true;
			this.closeTimer.Tick += new System.EventHandler(this.closeTimer_Tick);
			// 
			// comboBox
			// 
			this.comboBox.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.comboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.comboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBox.FormattingEnabled = true;
			this.comboBox.ItemHeight = 14;
			this.comboBox.Location = new System.Drawing.Point(349, 0);
			this.comboBox.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
			this.comboBox.Name = "comboBox";
			this.comboBox.Size = new System.Drawing.Size(80, 20);
			this.comboBox.TabIndex = 1;
			this.comboBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.comboBox_KeyDown);
			// 
			// LANVEMEXAddVarCtl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.comboBox);
			this.Controls.Add(this.textBox);
			this.Name = "LANVEMEXAddVarCtl";
			this.Size = new System.Drawing.Size(429, 20);
			this.Leave += new System.EventHandler(this.LANVEMEXAddVarCtl_Leave);
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion
	}
}
