namespace GalvaNo
{
    partial class RecentProjectControl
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
            this.tableLayoutPanelPlaceControl = new System.Windows.Forms.TableLayoutPanel();
            this.labelProjectPath = new System.Windows.Forms.Label();
            this.labelProjectName = new System.Windows.Forms.Label();
            this.pictureBoxRecentProjects = new System.Windows.Forms.PictureBox();
            this.tableLayoutPanelPlaceControl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxRecentProjects)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanelPlaceControl
            // 
            this.tableLayoutPanelPlaceControl.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelPlaceControl.ColumnCount = 2;
            this.tableLayoutPanelPlaceControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 38F));
            this.tableLayoutPanelPlaceControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelPlaceControl.Controls.Add(this.labelProjectPath, 1, 1);
            this.tableLayoutPanelPlaceControl.Controls.Add(this.labelProjectName, 1, 0);
            this.tableLayoutPanelPlaceControl.Controls.Add(this.pictureBoxRecentProjects, 0, 0);
            this.tableLayoutPanelPlaceControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelPlaceControl.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelPlaceControl.Name = "tableLayoutPanelPlaceControl";
            this.tableLayoutPanelPlaceControl.RowCount = 2;
            this.tableLayoutPanelPlaceControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60F));
            this.tableLayoutPanelPlaceControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40F));
            this.tableLayoutPanelPlaceControl.Size = new System.Drawing.Size(580, 38);
            this.tableLayoutPanelPlaceControl.TabIndex = 1;
            // 
            // labelProjectPath
            // 
            this.labelProjectPath.AutoEllipsis = true;
            this.labelProjectPath.BackColor = System.Drawing.Color.Transparent;
            this.labelProjectPath.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelProjectPath.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelProjectPath.Location = new System.Drawing.Point(48, 22);
            this.labelProjectPath.Margin = new System.Windows.Forms.Padding(10, 0, 3, 0);
            this.labelProjectPath.Name = "labelProjectPath";
            this.labelProjectPath.Size = new System.Drawing.Size(529, 16);
            this.labelProjectPath.TabIndex = 2;
            this.labelProjectPath.Text = "Project Path";
            // 
            // labelProjectName
            // 
            this.labelProjectName.AutoEllipsis = true;
            this.labelProjectName.BackColor = System.Drawing.Color.Transparent;
            this.labelProjectName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelProjectName.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelProjectName.Location = new System.Drawing.Point(48, 0);
            this.labelProjectName.Margin = new System.Windows.Forms.Padding(10, 0, 3, 0);
            this.labelProjectName.Name = "labelProjectName";
            this.labelProjectName.Size = new System.Drawing.Size(529, 22);
            this.labelProjectName.TabIndex = 0;
            this.labelProjectName.Text = "Project Name";
            // 
            // pictureBoxRecentProjects
            // 
            this.pictureBoxRecentProjects.BackColor = System.Drawing.Color.Transparent;
            this.pictureBoxRecentProjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pictureBoxRecentProjects.Location = new System.Drawing.Point(3, 3);
            this.pictureBoxRecentProjects.Name = "pictureBoxRecentProjects";
            this.tableLayoutPanelPlaceControl.SetRowSpan(this.pictureBoxRecentProjects, 2);
            this.pictureBoxRecentProjects.Size = new System.Drawing.Size(32, 32);
            this.pictureBoxRecentProjects.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pictureBoxRecentProjects.TabIndex = 1;
            this.pictureBoxRecentProjects.TabStop = false;
            // 
            // RecentProjectControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanelPlaceControl);
            this.Margin = new System.Windows.Forms.Padding(3, 3, 3, 10);
            this.Name = "RecentProjectControl";
            this.Size = new System.Drawing.Size(580, 38);
            this.tableLayoutPanelPlaceControl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxRecentProjects)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelPlaceControl;
        private System.Windows.Forms.Label labelProjectPath;
        private System.Windows.Forms.Label labelProjectName;
        private System.Windows.Forms.PictureBox pictureBoxRecentProjects;
    }
}
