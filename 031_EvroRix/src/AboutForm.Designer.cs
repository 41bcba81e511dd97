namespace EvroRix
{
    partial class AboutForm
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutForm));
            this.aboutBannerLabel = new System.Windows.Forms.Label();
            this.aboutProductLabel = new System.Windows.Forms.Label();
            this.aboutCopyrightLabel = new System.Windows.Forms.Label();
            this.aboutLinkLabel = new System.Windows.Forms.LinkLabel();
            this.aboutGroupLicenseInfo = new System.Windows.Forms.GroupBox();
            this.aboutLicenseLabel = new System.Windows.Forms.Label();
            this.aboutLicenseDetailsBtn = new System.Windows.Forms.Button();
            this.aboutWarningLabel = new System.Windows.Forms.Label();
            this.aboutOkBtn = new System.Windows.Forms.Button();
            this.aboutSysInfoBtn = new System.Windows.Forms.Button();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.aboutGroupLicenseInfo.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            this.SuspendLayout();
            // 
            // aboutBannerLabel
            // 
            this.aboutBannerLabel.AutoSize = true;
            this.aboutBannerLabel.Font = new System.Drawing.Font("Arial", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aboutBannerLabel.Location = new System.Drawing.Point(57, 17);
            this.aboutBannerLabel.Name = "aboutBannerLabel";
            this.aboutBannerLabel.Size = new System.Drawing.Size(152, 24);
            this.aboutBannerLabel.TabIndex = 0;
            this.aboutBannerLabel.Text = "BANNER TEXT";
            // 
            // aboutProductLabel
            // 
            this.aboutProductLabel.AutoSize = true;
            this.aboutProductLabel.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aboutProductLabel.Location = new System.Drawing.Point(28, 69);
            this.aboutProductLabel.Name = "aboutProductLabel";
            this.aboutProductLabel.Size = new System.Drawing.Size(99, 15);
            this.aboutProductLabel.TabIndex = 1;
            this.aboutProductLabel.Text = "PRODUCT TEXT";
            // 
            // aboutCopyrightLabel
            // 
            this.aboutCopyrightLabel.AutoSize = true;
            this.aboutCopyrightLabel.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aboutCopyrightLabel.Location = new System.Drawing.Point(28, 86);
            this.aboutCopyrightLabel.Name = "aboutCopyrightLabel";
            this.aboutCopyrightLabel.Size = new System.Drawing.Size(62, 15);
            this.aboutCopyrightLabel.TabIndex = 2;
            this.aboutCopyrightLabel.Text = "Copyright ";
            // 
            // aboutLinkLabel
            // 
            this.aboutLinkLabel.AutoSize = true;
            this.aboutLinkLabel.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aboutLinkLabel.Location = new System.Drawing.Point(28, 111);
            this.aboutLinkLabel.Name = "aboutLinkLabel";
            this.aboutLinkLabel.Size = new System.Drawing.Size(72, 15);
            this.aboutLinkLabel.TabIndex = 3;
            this.aboutLinkLabel.TabStop = true;
            this.aboutLinkLabel.Text = "website link";
            this.aboutLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.aboutLinkLabel_LinkClicked);
            // 
            // aboutGroupLicenseInfo
            // 
            this.aboutGroupLicenseInfo.Controls.Add(this.aboutLicenseLabel);
            this.aboutGroupLicenseInfo.Controls.Add(this.aboutLicenseDetailsBtn);
            this.aboutGroupLicenseInfo.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aboutGroupLicenseInfo.Location = new System.Drawing.Point(12, 139);
            this.aboutGroupLicenseInfo.Name = "aboutGroupLicenseInfo";
            this.aboutGroupLicenseInfo.Size = new System.Drawing.Size(452, 68);
            this.aboutGroupLicenseInfo.TabIndex = 4;
            this.aboutGroupLicenseInfo.TabStop = false;
            this.aboutGroupLicenseInfo.Text = "License Information";
            // 
            // aboutLicenseLabel
            // 
            this.aboutLicenseLabel.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aboutLicenseLabel.Location = new System.Drawing.Point(6, 24);
            this.aboutLicenseLabel.Name = "aboutLicenseLabel";
            this.aboutLicenseLabel.Size = new System.Drawing.Size(359, 32);
            this.aboutLicenseLabel.TabIndex = 0;
            this.aboutLicenseLabel.Text = "current licensee\r\nlicense expiration\r\n";
            // 
            // aboutLicenseDetailsBtn
            // 
            this.aboutLicenseDetailsBtn.Location = new System.Drawing.Point(371, 26);
            this.aboutLicenseDetailsBtn.Name = "aboutLicenseDetailsBtn";
            this.aboutLicenseDetailsBtn.Size = new System.Drawing.Size(75, 23);
            this.aboutLicenseDetailsBtn.TabIndex = 1;
            this.aboutLicenseDetailsBtn.Text = "Details...";
            this.aboutLicenseDetailsBtn.UseVisualStyleBackColor = true;
            this.aboutLicenseDetailsBtn.Click += new System.EventHandler(this.aboutLicenseDetailsBtn_Click);
            // 
            // aboutWarningLabel
            // 
            this.aboutWarningLabel.Location = new System.Drawing.Point(9, 231);
            this.aboutWarningLabel.Name = "aboutWarningLabel";
            this.aboutWarningLabel.Size = new System.Drawing.Size(328, 73);
            this.aboutWarningLabel.TabIndex = 5;
            this.aboutWarningLabel.Text = resources.GetString("aboutWarningLabel.Text");
            // 
            // aboutOkBtn
            // 
            this.aboutOkBtn.Location = new System.Drawing.Point(353, 231);
            this.aboutOkBtn.Name = "aboutOkBtn";
            this.aboutOkBtn.Size = new System.Drawing.Size(111, 23);
            this.aboutOkBtn.TabIndex = 6;
            this.aboutOkBtn.Text = "OK";
            this.aboutOkBtn.UseVisualStyleBackColor = true;
            this.aboutOkBtn.Click += new System.EventHandler(this.aboutOkBtn_Click);
            // 
            // aboutSysInfoBtn
            // 
            this.aboutSysInfoBtn.Location = new System.Drawing.Point(353, 260);
            this.aboutSysInfoBtn.Name = "aboutSysInfoBtn";
            this.aboutSysInfoBtn.Size = new System.Drawing.Size(111, 23);
            this.aboutSysInfoBtn.TabIndex = 7;
            this.aboutSysInfoBtn.Text = "System Information";
            this.aboutSysInfoBtn.UseVisualStyleBackColor = true;
            this.aboutSysInfoBtn.Click += new System.EventHandler(this.aboutSysInfoBtn_Click);
            // 
            // pictureBox1
            // 
            this.pictureBox1.BackgroundImage = global::EvroRix.Properties.Resources.EvroRix;
            this.pictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.pictureBox1.InitialImage = global::EvroRix.Properties.Resources.EvroRix;
            this.pictureBox1.Location = new System.Drawing.Point(12, 12);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(36, 35);
            this.pictureBox1.TabIndex = 8;
            this.pictureBox1.TabStop = false;
            // 
            // pictureBox2
            // 
            this.pictureBox2.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pictureBox2.BackgroundImage")));
            this.pictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.pictureBox2.Location = new System.Drawing.Point(12, 218);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(452, 2);
            this.pictureBox2.TabIndex = 9;
            this.pictureBox2.TabStop = false;
            // 
            // AboutForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(472, 313);
            this.Controls.Add(this.aboutBannerLabel);
            this.Controls.Add(this.aboutProductLabel);
            this.Controls.Add(this.aboutCopyrightLabel);
            this.Controls.Add(this.aboutLinkLabel);
            this.Controls.Add(this.aboutGroupLicenseInfo);
            this.Controls.Add(this.aboutWarningLabel);
            this.Controls.Add(this.aboutOkBtn);
            this.Controls.Add(this.aboutSysInfoBtn);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.pictureBox2);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "AboutForm";
            this.Text = "About suite title";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.AboutForm_FormClosing);
            this.aboutGroupLicenseInfo.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label aboutBannerLabel;
        private System.Windows.Forms.Label aboutProductLabel;
        private System.Windows.Forms.Label aboutCopyrightLabel;
        private System.Windows.Forms.LinkLabel aboutLinkLabel;
        private System.Windows.Forms.GroupBox aboutGroupLicenseInfo;
        private System.Windows.Forms.Button aboutLicenseDetailsBtn;
        private System.Windows.Forms.Label aboutLicenseLabel;
        private System.Windows.Forms.Label aboutWarningLabel;
        private System.Windows.Forms.Button aboutOkBtn;
        private System.Windows.Forms.Button aboutSysInfoBtn;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.PictureBox pictureBox2;
    }
}
