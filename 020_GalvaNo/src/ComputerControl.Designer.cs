using System.Windows.Forms;

namespace GalvaNo
{
    partial class ComputerControl 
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
            this.pictureBoxComputer = new System.Windows.Forms.PictureBox();
            this.labelComputer = new System.Windows.Forms.Label();
            this.tableLayoutPanelRecentFolders = new System.Windows.Forms.TableLayoutPanel();
            ( (System.ComponentModel.ISupportInitialize)( this.pictureBoxComputer ) ).BeginInit();
            this.SuspendLayout();
            // 
            // pictureBoxComputer
            // 
            this.pictureBoxComputer.Image = global::GalvaNo.Properties.Resources.placeComputer;
            this.pictureBoxComputer.Location = new System.Drawing.Point( 27, 2 );
            this.pictureBoxComputer.Margin = new System.Windows.Forms.Padding( 0 );
            this.pictureBoxComputer.Name = "pictureBoxComputer";
			this.pictureBoxComputer.Size = new System.Drawing.Size( 32, 32 );
            this.pictureBoxComputer.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBoxComputer.TabIndex = 2;
            this.pictureBoxComputer.TabStop = false;
            // 
            // labelComputer
            // 
            this.labelComputer.Font = new System.Drawing.Font( "Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ( (byte)( 0 ) ) );
            this.labelComputer.Location = new System.Drawing.Point( 66, 3 );
            this.labelComputer.Margin = new System.Windows.Forms.Padding( 10, 0, 3, 3 );
            this.labelComputer.Name = "labelComputer";
            this.labelComputer.Size = new System.Drawing.Size( 500, 29 );
            this.labelComputer.TabIndex = 3;
            this.labelComputer.Text = "Computer";
            this.labelComputer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanelRecentFolders
            // 
            this.tableLayoutPanelRecentFolders.Anchor = ( (System.Windows.Forms.AnchorStyles)( ( ( ( System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom )
            | System.Windows.Forms.AnchorStyles.Left )
            | System.Windows.Forms.AnchorStyles.Right ) ) );
            this.tableLayoutPanelRecentFolders.AutoScroll = true;
            this.tableLayoutPanelRecentFolders.ColumnCount = 1;
            this.tableLayoutPanelRecentFolders.ColumnStyles.Add( new System.Windows.Forms.ColumnStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.tableLayoutPanelRecentFolders.Location = new System.Drawing.Point( 27, 47 );
            this.tableLayoutPanelRecentFolders.Name = "tableLayoutPanelRecentFolders";
            this.tableLayoutPanelRecentFolders.RowCount = 1;
            this.tableLayoutPanelRecentFolders.RowStyles.Add( new System.Windows.Forms.RowStyle( System.Windows.Forms.SizeType.Percent, 100F ) );
            this.tableLayoutPanelRecentFolders.Size = new System.Drawing.Size( 900, 517 );
            this.tableLayoutPanelRecentFolders.TabIndex = 3;
            // 
            // ComputerControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add( this.labelComputer );
            this.Controls.Add( this.tableLayoutPanelRecentFolders );
            this.Controls.Add( this.pictureBoxComputer );
            this.Name = "ComputerControl";
            this.Size = new System.Drawing.Size( 930, 567 );
            ( (System.ComponentModel.ISupportInitialize)( this.pictureBoxComputer ) ).EndInit();
            this.ResumeLayout( false );

        }

        #endregion

        private PictureBox pictureBoxComputer;
        private Label labelComputer;
        private TableLayoutPanel tableLayoutPanelRecentFolders;
    }
}
