namespace EvroRix {
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;
    
    partial class OptionsForm {
        
        private System.Windows.Forms.PropertyGrid propertyGridKB;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            this.propertyGridKB = new System.Windows.Forms.PropertyGrid();
            this.SuspendLayout();
            // 
            // propertyGridKB
            // 
            this.propertyGridKB.CategoryForeColor = System.Drawing.SystemColors.InactiveCaptionText;
            this.propertyGridKB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.propertyGridKB.Location = new System.Drawing.Point(0, 0);
            this.propertyGridKB.Name = "propertyGridKB";
            this.propertyGridKB.Size = new System.Drawing.Size(490, 368);
            this.propertyGridKB.TabIndex = 0;
            // 
            // OptionsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(490, 368);
            this.Controls.Add(this.propertyGridKB);
            this.Name = "OptionsForm";
            this.Text = "Options";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.OptionsForm_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.OptionsForm_FormClosed);
            this.Load += new System.EventHandler(this.OptionsForm_Load);
            this.ResumeLayout(false);

        }
    }
}
