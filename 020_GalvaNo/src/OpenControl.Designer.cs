using System.Windows.Forms;

namespace GalvaNo
{
    partial class OpenControl 
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose( bool disposing )
        {
            if( disposing && ( components != null ) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanelOpen = new System.Windows.Forms.TableLayoutPanel();
            this.labelOpen = new System.Windows.Forms.Label();
            this.tableLayoutPanelPlaces = new System.Windows.Forms.TableLayoutPanel();
            this.panelOpenSubControl = new System.Windows.Forms.Panel();
            this.panelSeparator = new System.Windows.Forms.Panel();
            this.tableLayoutPanelOpenPlaces = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanelOpen.SuspendLayout();
            this.tableLayoutPanelPlaces.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanelOpen
            // 
            this.tableLayoutPanelOpen.ColumnCount = 2;
            this.tableLayoutPanelOpen.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Absolute, 20F ) );
            this.tableLayoutPanelOpen.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.tableLayoutPanelOpen.Controls.Add( this.labelOpen, 1, 0 );
            this.tableLayoutPanelOpen.Controls.Add( this.tableLayoutPanelPlaces, 1, 1 );
            this.tableLayoutPanelOpen.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelOpen.Location = new System.Drawing.Point( 0, 0 );
            this.tableLayoutPanelOpen.Name = "tableLayoutPanelOpen";
            this.tableLayoutPanelOpen.RowCount = 2;
            this.tableLayoutPanelOpen.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Absolute, 100F ) );
            this.tableLayoutPanelOpen.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.tableLayoutPanelOpen.Size = new System.Drawing.Size( 1130, 625 );
            this.tableLayoutPanelOpen.TabIndex = 0;
            // 
            // labelOpen
            // 
            this.labelOpen.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left ) ) );
            this.labelOpen.AutoSize = true;
            this.labelOpen.Font = new System.Drawing.Font( "Microsoft Sans Serif", 27.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ( (byte)( 0 ) ) );
            this.labelOpen.Location = new System.Drawing.Point( 23, 48 );
            this.labelOpen.Margin = new System.Windows.Forms.Padding( 3, 0, 3, 10 );
            this.labelOpen.Name = "labelOpen";
            this.labelOpen.Size = new System.Drawing.Size( 110, 42 );
            this.labelOpen.TabIndex = 0;
            this.labelOpen.Text = "Open";
            // 
            // tableLayoutPanelPlaces
            // 
            this.tableLayoutPanelPlaces.ColumnCount = 3;
            this.tableLayoutPanelPlaces.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Absolute, 300F ) );
            this.tableLayoutPanelPlaces.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Absolute, 1F ) );
            this.tableLayoutPanelPlaces.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.tableLayoutPanelPlaces.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Absolute, 20F ) );
            this.tableLayoutPanelPlaces.Controls.Add( this.panelOpenSubControl, 2, 0 );
            this.tableLayoutPanelPlaces.Controls.Add( this.panelSeparator, 1, 0 );
            this.tableLayoutPanelPlaces.Controls.Add( this.tableLayoutPanelOpenPlaces, 0, 0 );
            this.tableLayoutPanelPlaces.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelPlaces.Location = new System.Drawing.Point( 23, 103 );
            this.tableLayoutPanelPlaces.Name = "tableLayoutPanelPlaces";
            this.tableLayoutPanelPlaces.RowCount = 1;
            this.tableLayoutPanelPlaces.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.tableLayoutPanelPlaces.Size = new System.Drawing.Size( 1104, 519 );
            this.tableLayoutPanelPlaces.TabIndex = 1;
            // 
            // panelOpenSubControl
            // 
            this.panelOpenSubControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelOpenSubControl.Location = new System.Drawing.Point( 304, 3 );
            this.panelOpenSubControl.Name = "panelOpenSubControl";
            this.panelOpenSubControl.Size = new System.Drawing.Size( 797, 513 );
            this.panelOpenSubControl.TabIndex = 2;
            // 
            // panelSeparator
            // 
            this.panelSeparator.BackColor = System.Drawing.Color.LightBlue;
            this.panelSeparator.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelSeparator.Location = new System.Drawing.Point( 300, 3 );
            this.panelSeparator.Margin = new System.Windows.Forms.Padding( 0, 3, 3, 3 );
            this.panelSeparator.Name = "panelSeparator";
            this.panelSeparator.Size = new System.Drawing.Size( 1, 513 );
            this.panelSeparator.TabIndex = 3;
            // 
            // tableLayoutPanelOpenPlaces
            // 
            this.tableLayoutPanelOpenPlaces.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelOpenPlaces.ColumnCount = 1;
            this.tableLayoutPanelOpenPlaces.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Percent, 50F ) );
            this.tableLayoutPanelOpenPlaces.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelOpenPlaces.Location = new System.Drawing.Point( 3, 0 );
            this.tableLayoutPanelOpenPlaces.Margin = new System.Windows.Forms.Padding( 3, 0, 0, 3 );
            this.tableLayoutPanelOpenPlaces.Name = "tableLayoutPanelOpenPlaces";
            this.tableLayoutPanelOpenPlaces.RowCount = 1;
            this.tableLayoutPanelOpenPlaces.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Percent, 50F ) );
            this.tableLayoutPanelOpenPlaces.Size = new System.Drawing.Size( 297, 516 );
            this.tableLayoutPanelOpenPlaces.TabIndex = 4;
            // 
            // OpenControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add( this.tableLayoutPanelOpen );
            this.Name = "OpenControl";
            this.Size = new System.Drawing.Size( 1130, 625 );
            this.tableLayoutPanelOpen.ResumeLayout( false );
            this.tableLayoutPanelOpen.PerformLayout();
            this.tableLayoutPanelPlaces.ResumeLayout( false );
            this.ResumeLayout( false );

        }
        #endregion

        private TableLayoutPanel tableLayoutPanelOpen;
        private Label labelOpen;
        private TableLayoutPanel tableLayoutPanelPlaces;
        private Panel panelOpenSubControl;
        private Panel panelSeparator;
        private TableLayoutPanel tableLayoutPanelOpenPlaces;
    }
}
