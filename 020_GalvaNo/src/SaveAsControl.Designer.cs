namespace GalvaNo
{
    partial class SaveAsControl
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
            this.tableLayoutPanelSaveAs = new System.Windows.Forms.TableLayoutPanel();
            this.labelSaveAs = new System.Windows.Forms.Label();
            this.tableLayoutPanelPlaces = new System.Windows.Forms.TableLayoutPanel();
            this.panelSaveAsSubControl = new System.Windows.Forms.Panel();
            this.tableLayoutPanelSaveAsPlaces = new System.Windows.Forms.TableLayoutPanel();
            this.panelSeparator = new System.Windows.Forms.Panel();
            this.tableLayoutPanelSaveAs.SuspendLayout();
            this.tableLayoutPanelPlaces.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanelSaveAs
            // 
            this.tableLayoutPanelSaveAs.ColumnCount = 2;
            this.tableLayoutPanelSaveAs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelSaveAs.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelSaveAs.Controls.Add(this.labelSaveAs, 1, 0);
            this.tableLayoutPanelSaveAs.Controls.Add(this.tableLayoutPanelPlaces, 1, 1);
            this.tableLayoutPanelSaveAs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelSaveAs.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelSaveAs.Name = "tableLayoutPanelSaveAs";
            this.tableLayoutPanelSaveAs.RowCount = 2;
            this.tableLayoutPanelSaveAs.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tableLayoutPanelSaveAs.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelSaveAs.Size = new System.Drawing.Size(1130, 625);
            this.tableLayoutPanelSaveAs.TabIndex = 1;
            // 
            // labelSaveAs
            // 
            this.labelSaveAs.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelSaveAs.AutoSize = true;
            this.labelSaveAs.Font = new System.Drawing.Font("Microsoft Sans Serif", 27.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelSaveAs.Location = new System.Drawing.Point(23, 48);
            this.labelSaveAs.Margin = new System.Windows.Forms.Padding(3, 0, 3, 10);
            this.labelSaveAs.Name = "labelSaveAs";
            this.labelSaveAs.Size = new System.Drawing.Size(158, 42);
            this.labelSaveAs.TabIndex = 0;
            this.labelSaveAs.Text = "Save As";
            // 
            // tableLayoutPanelPlaces
            // 
            this.tableLayoutPanelPlaces.ColumnCount = 4;
            this.tableLayoutPanelPlaces.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 300F));
            this.tableLayoutPanelPlaces.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 1F));
            this.tableLayoutPanelPlaces.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 77.98507F));
            this.tableLayoutPanelPlaces.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.01493F));
            this.tableLayoutPanelPlaces.Controls.Add(this.panelSaveAsSubControl, 2, 0);
            this.tableLayoutPanelPlaces.Controls.Add(this.tableLayoutPanelSaveAsPlaces, 0, 0);
            this.tableLayoutPanelPlaces.Controls.Add(this.panelSeparator, 1, 0);
            this.tableLayoutPanelPlaces.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelPlaces.Location = new System.Drawing.Point(23, 103);
            this.tableLayoutPanelPlaces.Name = "tableLayoutPanelPlaces";
            this.tableLayoutPanelPlaces.RowCount = 1;
            this.tableLayoutPanelPlaces.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelPlaces.Size = new System.Drawing.Size(1104, 519);
            this.tableLayoutPanelPlaces.TabIndex = 1;
            // 
            // panelSaveAsSubControl
            // 
            this.panelSaveAsSubControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelSaveAsSubControl.Location = new System.Drawing.Point(304, 3);
            this.panelSaveAsSubControl.Name = "panelSaveAsSubControl";
            this.panelSaveAsSubControl.Size = new System.Drawing.Size(620, 513);
            this.panelSaveAsSubControl.TabIndex = 2;
            // 
            // tableLayoutPanelSaveAsPlaces
            // 
            this.tableLayoutPanelSaveAsPlaces.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelSaveAsPlaces.ColumnCount = 1;
            this.tableLayoutPanelSaveAsPlaces.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanelSaveAsPlaces.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelSaveAsPlaces.Location = new System.Drawing.Point(3, 0);
            this.tableLayoutPanelSaveAsPlaces.Margin = new System.Windows.Forms.Padding(3, 0, 0, 3);
            this.tableLayoutPanelSaveAsPlaces.Name = "tableLayoutPanelSaveAsPlaces";
            this.tableLayoutPanelSaveAsPlaces.RowCount = 1;
            this.tableLayoutPanelSaveAsPlaces.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanelSaveAsPlaces.Size = new System.Drawing.Size(297, 516);
            this.tableLayoutPanelSaveAsPlaces.TabIndex = 3;
            // 
            // panelSeparator
            // 
            this.panelSeparator.BackColor = System.Drawing.Color.LightBlue;
            this.panelSeparator.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelSeparator.Location = new System.Drawing.Point(300, 3);
            this.panelSeparator.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
            this.panelSeparator.Name = "panelSeparator";
            this.panelSeparator.Size = new System.Drawing.Size(1, 513);
            this.panelSeparator.TabIndex = 4;
            // 
            // SaveAsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanelSaveAs);
            this.Name = "SaveAsControl";
            this.Size = new System.Drawing.Size(1130, 625);
            this.tableLayoutPanelSaveAs.ResumeLayout(false);
            this.tableLayoutPanelSaveAs.PerformLayout();
            this.tableLayoutPanelPlaces.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelSaveAs;
        private System.Windows.Forms.Label labelSaveAs;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelPlaces;
        private System.Windows.Forms.Panel panelSaveAsSubControl;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelSaveAsPlaces;
        private System.Windows.Forms.Panel panelSeparator;
    }
}
