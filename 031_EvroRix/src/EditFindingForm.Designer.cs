namespace EvroRix
{
    partial class EditFindingForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        
        private Krypton.Toolkit.KryptonLabel kryptonLabelFindingName;
        private System.Windows.Forms.TextBox textBoxFindingName;
        private System.Windows.Forms.TextBox textBoxFindingDescription;
        private Krypton.Toolkit.KryptonLabel kryptonLabelFindingDecription;
        private Krypton.Toolkit.KryptonButton kryptonButtonCancel;
        private Krypton.Toolkit.KryptonButton kryptonButtonOK;
        private System.Windows.Forms.Label labelFindingErrorMessage;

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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.kryptonLabelFindingName = new Krypton.Toolkit.KryptonLabel();
            this.textBoxFindingName = new System.Windows.Forms.TextBox();
            this.textBoxFindingDescription = new System.Windows.Forms.TextBox();
            this.kryptonLabelFindingDecription = new Krypton.Toolkit.KryptonLabel();
            this.kryptonButtonCancel = new Krypton.Toolkit.KryptonButton();
            this.kryptonButtonOK = new Krypton.Toolkit.KryptonButton();
            this.labelFindingErrorMessage = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // kryptonLabelFindingName
            // 
            this.kryptonLabelFindingName.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.kryptonLabelFindingName.Location = new System.Drawing.Point(8, 13);
            this.kryptonLabelFindingName.Name = "kryptonLabelFindingName";
            this.kryptonLabelFindingName.Size = new System.Drawing.Size(46, 20);
            this.kryptonLabelFindingName.TabIndex = 19;
            this.kryptonLabelFindingName.Values.Text = "Name:";
            // 
            // textBoxFindingName
            // 
            this.textBoxFindingName.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.textBoxFindingName.Location = new System.Drawing.Point(60, 13);
            this.textBoxFindingName.Name = "textBoxFindingName";
            this.textBoxFindingName.Size = new System.Drawing.Size(256, 20);
            this.textBoxFindingName.TabIndex = 18;
            this.textBoxFindingName.TextChanged += new System.EventHandler(this.textBoxFindingName_TextChanged);
            // 
            // textBoxFindingDescription
            // 
            this.textBoxFindingDescription.Anchor = ((System.Windows.Forms.AnchorStyles) (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.textBoxFindingDescription.Location = new System.Drawing.Point(8, 102);
            this.textBoxFindingDescription.Multiline = true;
            this.textBoxFindingDescription.Name = "textBoxFindingDescription";
            this.textBoxFindingDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.textBoxFindingDescription.Size = new System.Drawing.Size(308, 149);
            this.textBoxFindingDescription.TabIndex = 21;
            // 
            // kryptonLabelFindingDecription
            // 
            this.kryptonLabelFindingDecription.Anchor = ((System.Windows.Forms.AnchorStyles) (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.kryptonLabelFindingDecription.Location = new System.Drawing.Point(8, 76);
            this.kryptonLabelFindingDecription.Name = "kryptonLabelFindingDecription";
            this.kryptonLabelFindingDecription.Size = new System.Drawing.Size(75, 20);
            this.kryptonLabelFindingDecription.TabIndex = 20;
            this.kryptonLabelFindingDecription.Values.Text = "Description:";
            // 
            // kryptonButtonCancel
            // 
            this.kryptonButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)
            ));
            this.kryptonButtonCancel.Location = new System.Drawing.Point(251, 273);
            this.kryptonButtonCancel.Name = "kryptonButtonCancel";
            this.kryptonButtonCancel.Size = new System.Drawing.Size(65, 25);
            this.kryptonButtonCancel.TabIndex = 23;
            this.kryptonButtonCancel.Values.Text = "Cancel";
            this.kryptonButtonCancel.Click += new System.EventHandler(this.kryptonButtonCancel_Click);
            // 
            // kryptonButtonOK
            // 
            this.kryptonButtonOK.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)
            ));
            this.kryptonButtonOK.Location = new System.Drawing.Point(180, 273);
            this.kryptonButtonOK.Name = "kryptonButtonOK";
            this.kryptonButtonOK.Size = new System.Drawing.Size(65, 25);
            this.kryptonButtonOK.TabIndex = 22;
            this.kryptonButtonOK.Values.Text = "OK";
            this.kryptonButtonOK.Click += new System.EventHandler(this.kryptonButtonOK_Click);
            // 
            // labelFindingErrorMessage
            // 
            this.labelFindingErrorMessage.AutoSize = true;
            this.labelFindingErrorMessage.Location = new System.Drawing.Point(60, 40);
            this.labelFindingErrorMessage.Name = "labelFindingErrorMessage";
            this.labelFindingErrorMessage.Size = new System.Drawing.Size(115, 13);
            this.labelFindingErrorMessage.TabIndex = 25;
            this.labelFindingErrorMessage.Text = "Finding Error Message:";
            // 
            // EditFindingForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(328, 310);
            this.Controls.Add(this.labelFindingErrorMessage);
            this.Controls.Add(this.kryptonButtonCancel);
            this.Controls.Add(this.kryptonButtonOK);
            this.Controls.Add(this.textBoxFindingDescription);
            this.Controls.Add(this.kryptonLabelFindingDecription);
            this.Controls.Add(this.kryptonLabelFindingName);
            this.Controls.Add(this.textBoxFindingName);
            this.Name = "EditFindingForm";
            this.Text = "Edit Finding";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
