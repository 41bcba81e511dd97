namespace GalvaNo
{
    partial class SquareButtonControl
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
            this.tableLayoutPanelCreateButton = new System.Windows.Forms.TableLayoutPanel();
            this.pictureBoxControlImage = new System.Windows.Forms.PictureBox();
            this.labelControlName = new System.Windows.Forms.Label();
            this.tableLayoutPanelCreateButton.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxControlImage)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanelCreateButton
            // 
            this.tableLayoutPanelCreateButton.ColumnCount = 3;
            this.tableLayoutPanelCreateButton.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanelCreateButton.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 32F));
            this.tableLayoutPanelCreateButton.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanelCreateButton.Controls.Add(this.pictureBoxControlImage, 1, 1);
            this.tableLayoutPanelCreateButton.Controls.Add(this.labelControlName, 0, 2);
            this.tableLayoutPanelCreateButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelCreateButton.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelCreateButton.Name = "tableLayoutPanelCreateButton";
            this.tableLayoutPanelCreateButton.RowCount = 3;
            this.tableLayoutPanelCreateButton.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15F));
            this.tableLayoutPanelCreateButton.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32F));
            this.tableLayoutPanelCreateButton.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelCreateButton.Size = new System.Drawing.Size(80, 80);
            this.tableLayoutPanelCreateButton.TabIndex = 1;
            // 
            // pictureBoxControlImage
            // 
            this.pictureBoxControlImage.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pictureBoxControlImage.Location = new System.Drawing.Point(24, 15);
            this.pictureBoxControlImage.Margin = new System.Windows.Forms.Padding(0);
            this.pictureBoxControlImage.Name = "pictureBoxControlImage";
            this.pictureBoxControlImage.Size = new System.Drawing.Size(32, 32);
            this.pictureBoxControlImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBoxControlImage.TabIndex = 0;
            this.pictureBoxControlImage.TabStop = false;
            // 
            // labelControlName
            // 
            this.labelControlName.AutoSize = true;
            this.tableLayoutPanelCreateButton.SetColumnSpan(this.labelControlName, 3);
            this.labelControlName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelControlName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelControlName.Location = new System.Drawing.Point(3, 50);
            this.labelControlName.Margin = new System.Windows.Forms.Padding(3);
            this.labelControlName.Name = "labelControlName";
            this.labelControlName.Size = new System.Drawing.Size(74, 27);
            this.labelControlName.TabIndex = 1;
            this.labelControlName.Text = "ButtonName";
            this.labelControlName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // SquareButtonControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Controls.Add(this.tableLayoutPanelCreateButton);
            this.Name = "SquareButtonControl";
            this.Size = new System.Drawing.Size(80, 80);
            this.tableLayoutPanelCreateButton.ResumeLayout(false);
            this.tableLayoutPanelCreateButton.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxControlImage)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelCreateButton;
        private System.Windows.Forms.PictureBox pictureBoxControlImage;
        private System.Windows.Forms.Label labelControlName;

    }
}
