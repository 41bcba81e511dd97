namespace LicenseClientTool
{
    partial class LicenseBorrow
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LicenseBorrow));
            this.btnClose = new System.Windows.Forms.Button();
            this.labelDaysToBorrow = new System.Windows.Forms.Label();
            this.textBoxDaysToBorrow = new System.Windows.Forms.TextBox();
            this.buttonBorrow = new System.Windows.Forms.Button();
            this.buttonReturn = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Location = new System.Drawing.Point(273, 85);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 8;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = true;
            // 
            // labelDaysToBorrow
            // 
            this.labelDaysToBorrow.AutoSize = true;
            this.labelDaysToBorrow.Location = new System.Drawing.Point(12, 14);
            this.labelDaysToBorrow.Name = "labelDaysToBorrow";
            this.labelDaysToBorrow.Size = new System.Drawing.Size(232, 13);
            this.labelDaysToBorrow.TabIndex = 9;
            this.labelDaysToBorrow.Text = "Days of Borrow (License specific, 14 days max):";
            // 
            // textBoxDaysToBorrow
            // 
            this.textBoxDaysToBorrow.Location = new System.Drawing.Point(248, 12);
            this.textBoxDaysToBorrow.Name = "textBoxDaysToBorrow";
            this.textBoxDaysToBorrow.Size = new System.Drawing.Size(100, 20);
            this.textBoxDaysToBorrow.TabIndex = 10;
            // 
            // buttonBorrow
            // 
            this.buttonBorrow.Location = new System.Drawing.Point(100, 48);
            this.buttonBorrow.Name = "buttonBorrow";
            this.buttonBorrow.Size = new System.Drawing.Size(75, 23);
            this.buttonBorrow.TabIndex = 11;
            this.buttonBorrow.Text = "Borrow";
            this.buttonBorrow.UseVisualStyleBackColor = true;
            this.buttonBorrow.Click += new System.EventHandler(this.buttonBorrow_Click);
            // 
            // buttonReturn
            // 
            this.buttonReturn.Location = new System.Drawing.Point(181, 48);
            this.buttonReturn.Name = "buttonReturn";
            this.buttonReturn.Size = new System.Drawing.Size(75, 23);
            this.buttonReturn.TabIndex = 12;
            this.buttonReturn.Text = "Return";
            this.buttonReturn.UseVisualStyleBackColor = true;
            this.buttonReturn.Click += new System.EventHandler(this.buttonReturn_Click);
            // 
            // LicenseBorrow
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(356, 120);
            this.Controls.Add(this.buttonReturn);
            this.Controls.Add(this.buttonBorrow);
            this.Controls.Add(this.textBoxDaysToBorrow);
            this.Controls.Add(this.labelDaysToBorrow);
            this.Controls.Add(this.btnClose);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "LicenseBorrow";
            this.Text = "Borrow License";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.LicenseBorrow_FormClosing);
            this.Load += new System.EventHandler(this.LicenseBorrow_OnFormLoad);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Label labelDaysToBorrow;
        private System.Windows.Forms.TextBox textBoxDaysToBorrow;
        private System.Windows.Forms.Button buttonBorrow;
        private System.Windows.Forms.Button buttonReturn;
    }
}
