namespace GalvaNo
{
    partial class StartMasterControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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
            this.tableLayoutPanelStartMaster = new System.Windows.Forms.TableLayoutPanel();
            this.panelMasterStartLeft = new System.Windows.Forms.Panel();
            this.tableLayoutPanelStartMasterLeft = new System.Windows.Forms.TableLayoutPanel();
            this.labelTruePlanner = new System.Windows.Forms.Label();
            this.labelRecent = new System.Windows.Forms.Label();
            this.tableLayoutPanelOpenOtherProjects = new System.Windows.Forms.TableLayoutPanel();
            this.pictureBoxOpenOtherProjects = new System.Windows.Forms.PictureBox();
            this.labelOpenOtherProjects = new System.Windows.Forms.Label();
            this.tableLayoutPanelRecentProjects = new System.Windows.Forms.TableLayoutPanel();
            this.panelSeparator = new System.Windows.Forms.Panel();
            this.panelStartMasterRight = new System.Windows.Forms.Panel();
            this.tableLayoutPanelStartMaster.SuspendLayout();
            this.panelMasterStartLeft.SuspendLayout();
            this.tableLayoutPanelStartMasterLeft.SuspendLayout();
            this.tableLayoutPanelOpenOtherProjects.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxOpenOtherProjects)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanelStartMaster
            // 
            this.tableLayoutPanelStartMaster.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelStartMaster.ColumnCount = 2;
            this.tableLayoutPanelStartMaster.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 330F));
            this.tableLayoutPanelStartMaster.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelStartMaster.Controls.Add(this.panelMasterStartLeft, 0, 0);
            this.tableLayoutPanelStartMaster.Controls.Add(this.panelStartMasterRight, 1, 0);
            this.tableLayoutPanelStartMaster.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelStartMaster.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelStartMaster.Name = "tableLayoutPanelStartMaster";
            this.tableLayoutPanelStartMaster.RowCount = 1;
            this.tableLayoutPanelStartMaster.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelStartMaster.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 781F));
            this.tableLayoutPanelStartMaster.Size = new System.Drawing.Size(1239, 781);
            this.tableLayoutPanelStartMaster.TabIndex = 0;
            // 
            // panelMasterStartLeft
            // 
            this.panelMasterStartLeft.BackColor = System.Drawing.Color.SteelBlue;
            this.panelMasterStartLeft.Controls.Add(this.tableLayoutPanelStartMasterLeft);
            this.panelMasterStartLeft.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMasterStartLeft.Location = new System.Drawing.Point(3, 3);
            this.panelMasterStartLeft.Name = "panelMasterStartLeft";
            this.panelMasterStartLeft.Size = new System.Drawing.Size(324, 775);
            this.panelMasterStartLeft.TabIndex = 1;
            // 
            // tableLayoutPanelStartMasterLeft
            // 
            this.tableLayoutPanelStartMasterLeft.ColumnCount = 1;
            this.tableLayoutPanelStartMasterLeft.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelStartMasterLeft.Controls.Add(this.labelTruePlanner, 0, 0);
            this.tableLayoutPanelStartMasterLeft.Controls.Add(this.labelRecent, 0, 1);
            this.tableLayoutPanelStartMasterLeft.Controls.Add(this.tableLayoutPanelOpenOtherProjects, 0, 6);
            this.tableLayoutPanelStartMasterLeft.Controls.Add(this.tableLayoutPanelRecentProjects, 0, 2);
            this.tableLayoutPanelStartMasterLeft.Controls.Add(this.panelSeparator, 0, 4);
            this.tableLayoutPanelStartMasterLeft.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelStartMasterLeft.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelStartMasterLeft.Name = "tableLayoutPanelStartMasterLeft";
            this.tableLayoutPanelStartMasterLeft.RowCount = 7;
            this.tableLayoutPanelStartMasterLeft.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tableLayoutPanelStartMasterLeft.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50F));
            this.tableLayoutPanelStartMasterLeft.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelStartMasterLeft.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelStartMasterLeft.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0F));
            this.tableLayoutPanelStartMasterLeft.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelStartMasterLeft.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70F));
            this.tableLayoutPanelStartMasterLeft.Size = new System.Drawing.Size(324, 775);
            this.tableLayoutPanelStartMasterLeft.TabIndex = 0;
            // 
            // labelTruePlanner
            // 
            this.labelTruePlanner.AutoSize = true;
            this.labelTruePlanner.BackColor = System.Drawing.Color.Transparent;
            this.labelTruePlanner.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelTruePlanner.Font = new System.Drawing.Font("Segoe UI", 32F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelTruePlanner.ForeColor = System.Drawing.Color.White;
            this.labelTruePlanner.Location = new System.Drawing.Point(3, 0);
            this.labelTruePlanner.Name = "labelTruePlanner";
            this.labelTruePlanner.Size = new System.Drawing.Size(318, 100);
            this.labelTruePlanner.TabIndex = 0;
            this.labelTruePlanner.Text = "TruePlanner";
            this.labelTruePlanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelRecent
            // 
            this.labelRecent.AutoSize = true;
            this.labelRecent.BackColor = System.Drawing.Color.Transparent;
            this.labelRecent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelRecent.Font = new System.Drawing.Font("Segoe UI", 22F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelRecent.ForeColor = System.Drawing.Color.White;
            this.labelRecent.Location = new System.Drawing.Point(3, 100);
            this.labelRecent.Name = "labelRecent";
            this.labelRecent.Size = new System.Drawing.Size(318, 50);
            this.labelRecent.TabIndex = 1;
            this.labelRecent.Text = "Recent";
            this.labelRecent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanelOpenOtherProjects
            // 
            this.tableLayoutPanelOpenOtherProjects.ColumnCount = 2;
            this.tableLayoutPanelOpenOtherProjects.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanelOpenOtherProjects.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelOpenOtherProjects.Controls.Add(this.pictureBoxOpenOtherProjects, 0, 0);
            this.tableLayoutPanelOpenOtherProjects.Controls.Add(this.labelOpenOtherProjects, 1, 0);
            this.tableLayoutPanelOpenOtherProjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelOpenOtherProjects.Location = new System.Drawing.Point(10, 708);
            this.tableLayoutPanelOpenOtherProjects.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.tableLayoutPanelOpenOtherProjects.Name = "tableLayoutPanelOpenOtherProjects";
            this.tableLayoutPanelOpenOtherProjects.RowCount = 2;
            this.tableLayoutPanelOpenOtherProjects.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanelOpenOtherProjects.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelOpenOtherProjects.Size = new System.Drawing.Size(311, 64);
            this.tableLayoutPanelOpenOtherProjects.TabIndex = 3;
            // 
            // pictureBoxOpenOtherProjects
            // 
            this.pictureBoxOpenOtherProjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pictureBoxOpenOtherProjects.Image = global::GalvaNo.Properties.Resources.folderWhite_24x24;
            this.pictureBoxOpenOtherProjects.Location = new System.Drawing.Point(3, 3);
            this.pictureBoxOpenOtherProjects.Name = "pictureBoxOpenOtherProjects";
            this.pictureBoxOpenOtherProjects.Size = new System.Drawing.Size(24, 24);
            this.pictureBoxOpenOtherProjects.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBoxOpenOtherProjects.TabIndex = 0;
            this.pictureBoxOpenOtherProjects.TabStop = false;
            // 
            // labelOpenOtherProjects
            // 
            this.labelOpenOtherProjects.AutoSize = true;
            this.labelOpenOtherProjects.BackColor = System.Drawing.Color.Transparent;
            this.labelOpenOtherProjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelOpenOtherProjects.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelOpenOtherProjects.ForeColor = System.Drawing.Color.White;
            this.labelOpenOtherProjects.Location = new System.Drawing.Point(33, 0);
            this.labelOpenOtherProjects.Name = "labelOpenOtherProjects";
            this.labelOpenOtherProjects.Size = new System.Drawing.Size(275, 30);
            this.labelOpenOtherProjects.TabIndex = 1;
            this.labelOpenOtherProjects.Text = "Open Other Projects";
            this.labelOpenOtherProjects.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.labelOpenOtherProjects.Click += new System.EventHandler(this.labelOpenOtherProjects_Click);
            this.labelOpenOtherProjects.MouseEnter += new System.EventHandler(this.labelOpenOtherProjects_MouseEnter);
            this.labelOpenOtherProjects.MouseLeave += new System.EventHandler(this.labelOpenOtherProjects_MouseLeave);
            // 
            // tableLayoutPanelRecentProjects
            // 
            this.tableLayoutPanelRecentProjects.ColumnCount = 1;
			this.tableLayoutPanelRecentProjects.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tableLayoutPanelRecentProjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelRecentProjects.Location = new System.Drawing.Point(3, 153);
            this.tableLayoutPanelRecentProjects.Name = "tableLayoutPanelRecentProjects";
            this.tableLayoutPanelRecentProjects.RowCount = 1;
			this.tableLayoutPanelRecentProjects.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tableLayoutPanelRecentProjects.Size = new System.Drawing.Size(318, 509);
            this.tableLayoutPanelRecentProjects.TabIndex = 4;
            // 
            // panelSeparator
            // 
            this.panelSeparator.BackColor = System.Drawing.Color.LightBlue;
            this.panelSeparator.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelSeparator.Location = new System.Drawing.Point(10, 688);
            this.panelSeparator.Margin = new System.Windows.Forms.Padding(10, 3, 10, 3);
            this.panelSeparator.Name = "panelSeparator";
            this.panelSeparator.Size = new System.Drawing.Size(304, 1);
            this.panelSeparator.TabIndex = 5;
            // 
            // panelStartMasterRight
            // 
            this.panelStartMasterRight.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelStartMasterRight.Location = new System.Drawing.Point(333, 3);
            this.panelStartMasterRight.Name = "panelStartMasterRight";
            this.panelStartMasterRight.Size = new System.Drawing.Size(903, 775);
            this.panelStartMasterRight.TabIndex = 2;
            // 
            // StartMasterControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanelStartMaster);
            this.Name = "StartMasterControl";
            this.Size = new System.Drawing.Size(1239, 781);
            this.tableLayoutPanelStartMaster.ResumeLayout(false);
            this.panelMasterStartLeft.ResumeLayout(false);
            this.tableLayoutPanelStartMasterLeft.ResumeLayout(false);
            this.tableLayoutPanelStartMasterLeft.PerformLayout();
            this.tableLayoutPanelOpenOtherProjects.ResumeLayout(false);
            this.tableLayoutPanelOpenOtherProjects.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxOpenOtherProjects)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelStartMaster;
        private System.Windows.Forms.Label labelTruePlanner;
        private System.Windows.Forms.Panel panelMasterStartLeft;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelStartMasterLeft;
        private System.Windows.Forms.Label labelRecent;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelOpenOtherProjects;
        private System.Windows.Forms.PictureBox pictureBoxOpenOtherProjects;
        private System.Windows.Forms.Label labelOpenOtherProjects;
        private System.Windows.Forms.Panel panelStartMasterRight;   
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelRecentProjects;
        private System.Windows.Forms.Panel panelSeparator;
    }
}
