namespace EvroRix
{
    partial class AddTextPropertyForm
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

        private void InitializeComponent()
        {
            this.kryptonCheckedListAddMore = new Krypton.Toolkit.KryptonCheckedListBox();
            this.addPropCancel = new Krypton.Toolkit.KryptonButton();
            this.addPropOK = new Krypton.Toolkit.KryptonButton();
            this.SuspendLayout();
            // 
            // kryptonCheckedListAddMore
            // 
            this.kryptonCheckedListAddMore.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonCheckedListAddMore.CheckOnClick = true;
            this.kryptonCheckedListAddMore.Location = new System.Drawing.Point(12, 23);
            this.kryptonCheckedListAddMore.Name = "kryptonCheckedListAddMore";
            this.kryptonCheckedListAddMore.Size = new System.Drawing.Size(310, 156);
            this.kryptonCheckedListAddMore.TabIndex = 0;
            // 
            // addPropCancel
            // 
            this.addPropCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.addPropCancel.Location = new System.Drawing.Point(243, 202);
            this.addPropCancel.Name = "addPropCancel";
            this.addPropCancel.Size = new System.Drawing.Size(79, 25);
            this.addPropCancel.TabIndex = 1;
            this.addPropCancel.Values.Text = "Cancel";
            this.addPropCancel.Click += new System.EventHandler(this.addPropCancel_Click);
            // 
            // addPropOK
            // 
            this.addPropOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.addPropOK.Location = new System.Drawing.Point(168, 202);
            this.addPropOK.Name = "addPropOK";
            this.addPropOK.Size = new System.Drawing.Size(69, 25);
            this.addPropOK.TabIndex = 2;
            this.addPropOK.Values.Text = "OK";
            this.addPropOK.Click += new System.EventHandler(this.addPropOK_Click);
            // 
            // AddTextPropertyForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(334, 239);
            this.Controls.Add(this.addPropOK);
            this.Controls.Add(this.addPropCancel);
            this.Controls.Add(this.kryptonCheckedListAddMore);
            this.Name = "AddTextPropertyForm";
            this.Text = "Add Property";
            this.ResumeLayout(false);
        }

        public Krypton.Toolkit.KryptonCheckedListBox kryptonCheckedListAddMore;
        private Krypton.Toolkit.KryptonButton addPropCancel;
        private Krypton.Toolkit.KryptonButton addPropOK;
    }
}
