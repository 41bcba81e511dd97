namespace GalvaNo
{
    partial class RecentProjectsControl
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
            this.labelRecentProjects = new System.Windows.Forms.Label();
            this.tableLayoutPanelRPC = new System.Windows.Forms.TableLayoutPanel();
            this.SuspendLayout();
            // 
            // labelRecentProjects
            // 
            this.labelRecentProjects.AutoSize = true;
            this.labelRecentProjects.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelRecentProjects.ForeColor = System.Drawing.SystemColors.MenuHighlight;
            this.labelRecentProjects.Location = new System.Drawing.Point(17, 9);
            this.labelRecentProjects.Name = "labelRecentProjects";
            this.labelRecentProjects.Size = new System.Drawing.Size(164, 25);
            this.labelRecentProjects.TabIndex = 0;
            this.labelRecentProjects.Text = "Recent Projects";
            // 
            // tableLayoutPanelRPC
            // 
            this.tableLayoutPanelRPC.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tableLayoutPanelRPC.AutoScroll = true;
            this.tableLayoutPanelRPC.ColumnCount = 1;
            this.tableLayoutPanelRPC.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelRPC.Location = new System.Drawing.Point(22, 41);
            this.tableLayoutPanelRPC.Name = "tableLayoutPanelRPC";
            this.tableLayoutPanelRPC.RowCount = 1;
            this.tableLayoutPanelRPC.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelRPC.Size = new System.Drawing.Size(575, 630);
            this.tableLayoutPanelRPC.TabIndex = 1;
            // 
            // RecentProjectsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.tableLayoutPanelRPC);
            this.Controls.Add(this.labelRecentProjects);
            this.Name = "RecentProjectsControl";
            this.Size = new System.Drawing.Size(600, 674);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label labelRecentProjects;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelRPC;
    }
}
