using System;
using System.Windows.Forms;
using System.Drawing;

namespace LicenseClientTool
{
    public class LicenseAgreement : Form
    {
        public LicenseAgreement()
        {
            InitializeComponent();
        }

        private void LicenseAgreement_Load(object sender, EventArgs e)
        {
            SetInitialControlValues();
        }

        private void SetInitialControlValues()
        {
            string headerText;
            Font textStyleTitle = new Font("Microsoft Sans Serif", 9.0f, FontStyle.Bold);
            Font textStyleHeader = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold);
            Font textStyleNormal = new Font("Microsoft Sans Serif", 9f);
            Font textStyleSmall = new Font("Microsoft Sans Serif", 8.25f);

            richTxtBoxLicenseAgreement.SelectionAlignment = HorizontalAlignment.Center;
            headerText = "VENDORCO, L.L.C..\r\n\r\n";
            SetTextWithFont(headerText, textStyleTitle);

            headerText = "SOFTWARE LICENSE AGREEMENT\r\n\r\n";
            SetTextWithFont(headerText, textStyleTitle);

            headerText = "NOTICE - READ THIS BEFORE DOWNLOADING, COPYING OR USING THE SOFTWARE\r\n\r\n";
            SetTextWithFont(headerText, textStyleTitle);
            richTxtBoxLicenseAgreement.SelectionAlignment = HorizontalAlignment.Left;

            headerText = "INSTALLING AND USING THE SOFTWARE ACCOMPANYING THIS LICENSE INDICATES YOUR ACCEPTANCE OF THESE TERMS AND CONDITIONS. READ ALL OF THE TERMS AND CONDITIONS OF THIS LICENSE AGREEMENT PRIOR TO INSTALLING OR USING THE SOFTWARE. IF YOU DO NOT ACCEPT THESE TERMS, YOU MUST DELETE THE SOFTWARE FROM YOUR HARDWARE.\r\n\r\n";
            SetTextWithFont(headerText, textStyleNormal);

            headerText = "PLEASE NOTE THAT YOU MAY NOT USE, COPY, MODIFY OR TRANSFER THE SOFTWARE OR DOCUMENTATION OR ANY COPY, EXCEPT AS EXPRESSLY PROVIDED IN THIS AGREEMENT.\r\n\r\n";
            SetTextWithFont(headerText, textStyleNormal);

            headerText = "Definitions";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - Software means one or more of the following: (1) Vendorco® Estimating Suite, Vendorco H, Vendorco HL, Vendorco M, Vendorco S, TALVITRA, PELROLIX, NORBELOR, Table Administrator, Microsoft Excel® Solution, TOC Solution, Vendorco ZalraDex®, ZalraDex® Server, True S, True IT, True COCOMO, True H or any other ZalraDex® catalog, Affordability Companion™, (2) one or a number of related computer programs embodied in material objects, such as compact discs, or accessed through the Vendorco Client Only website, including, but not limited to the Vendorco TeldaNor™, (3) supporting materials, such as instruction manuals, and (4) a security program for limiting the use of said computer programs to a particular computer.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "Grant of License";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - This software program (the “Software”) and the accompanying on-line read-me and help files (the “Documentation”) are licensed, not sold, to you by Vendorco, LLC (“Licensor”). The term “Software” shall also include any updates of the Software licensed to you by Licensor.  Subject to the terms of this Agreement, you have a non-exclusive and nontransferable right to use the Software and Documentation for non-commercial (e.g. not for resale or rental or the like), educational, evaluation or personal purposes only.  You may use the Software on a single computer located in the United States and its territories.  This Software is “in use” on a computer when it is loaded into the temporary memory (i.e. RAM) or installed into the permanent memory (e.g. hard drive, CD-ROM or other storage device) of that computer, except that a copy installed on a network server for the sole purpose of distribution to other computers is not “in use.”  You agree to use your best efforts to prevent and protect the contents of the Software and Documentation from unauthorized disclosure or use.  Licensor reserve all rights not expressly granted to you.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "Limitation on Use";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - You may not rent, lease, sell or otherwise transfer or distribute copies of the Software or Documentation to others.  You may not modify or translate the Software or the Documentation without the prior written consent of Licensor.  You may not reverse assemble, reverse compile or otherwise attempt to create the source code from the Software.  You may not use Licensor's name or other trademarks or refer to Licensor or Licensor's products directly or indirectly in any papers, articles, advertisements, sales presentations, news releases or releases to any third party without the prior written approval of Licensor for each such use.  You may not release the results of any performance or functional evaluation of the Software to any third party without prior written approval of Licensor for each such release.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "Other Rights and Limitations";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - You may not distribute the software (except as permitted herein below) by any means, including, but not limited to direct mail, retail, mail order or other means.  You may not copy or reproduce the Software or any accompanying documentation (except as permitted below).  You may not remove any proprietary notices or labels from the Software, and you may not modify, alter, translate, reverse engineer, decompile or disassemble (except to the extent that this restriction is expressly prohibited by applicable law), or create derivative works based on the Software.  You may not remove or alter any legal notices, such as trademark or copyright notices, affixed on or within the software or any accompanying documentation. \r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "Permitted Electronic Distribution and Copying";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - The Software and related Documentation are copyrighted by Licensor and its licensors.  You may make only the following copies of the Software: (1) you may copy the Software from your computer hard drive into your computer RAM and (2) you may make one \"back up\" or archival copy of the Software on one hard disk.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "Ownership";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - You agree that the Software and Documentation belong to Licensor.  You agree that you neither own nor hereby acquire any claim or right of ownership to the Software and Documentation or to any related patents, copyrights, trademarks or other intellectual property.  Licensor retains all right, title and interest in and to the Documentation and the Software and all copies thereof at all times, regardless of the form or media in or on which the original or other copies may subsequently exist.  This license is not a sale of the original or any subsequent copy.  All content accessed through the Software is the property of the applicable content owner and may be protected by applicable copyright law.  This license gives you no rights to such content.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "Term and Termination";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - In the event this License is renewed, the terms of this Agreement will apply to all subsequent terms except as stated to the contrary in this Agreement.  This license automatically terminates if you fail to comply with its terms and conditions.  You agree that, upon such termination, you will either destroy (or permanently erase) all copies of the Software and Documentation, or return the original Software and Documentation to Licensor, together with any other material you have received from Licensor in connection with the Software.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "DISCLAIMER OF WARRANTY";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - THE SOFTWARE IS PROVIDED AS IS WITHOUT WARRANTY OF ANY KIND.  TO THE MAXIMUM EXTENT PERMITTED BY APPLICABLE LAW, VENDORCO FURTHER DISCLAIMS ALL WARRANTIES, INCLUDING WITHOUT LIMITATION ANY IMPLIED WARRANTIES OF MERCHANTABILITY, FITNESS FOR A PARTICULAR PURPOSE, AND NONINFRINGEMENT.  VENDORCO SHALL IN NO EVENT BE LIABLE FOR ANY INCIDENTAL, SPECIAL OR CONSEQUENTIAL DAMAGES EVEN IF VENDORCO IS ON NOTICE OF THE POSSIBILITY OF SUCH DAMAGES.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "LIMITATION OF REMEDIES";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - IN NO EVENT WILL LICENSOR BE LIABLE FOR ANY INDIRECT DAMAGES OR OTHER RELIEF ARISING OUT OF YOUR USE OR INABILITY TO USE THE SOFTWARE INCLUDING, BY WAY OF ILLUSTRATION AND NOT LIMITATION, LOST PROFITS, LOST BUSINESS OR LOST OPPORTUNITY, OR ANY SPECIAL, INCIDENTAL OR CONSEQUENTIAL OR EXEMPLARY DAMAGES, INCLUDING LEGAL FEES, ARISING OUT OF SUCH USE OR INABILITY TO USE THE SOFTWARE, EVEN IF LICENSOR HAS BEEN ADVISED OF THE POSSIBILITY OF SUCH DAMAGES, OR FOR ANY CLAIM BY ANY OTHER PARTY.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "Indemnification";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - Vendorco shall hold you harmless against, and shall handle, defend or settle any claim, suit or other proceeding brought against you based upon an allegation that the use of the Software furnished pursuant to this Agreement constitutes an infringement of any copyright provided that Vendorco is notified promptly in writing of such allegation, suit, or proceeding, and given full and complete authority, information and assistance (at Vendorco's expense) for the defense and settlement of the same.  Vendorco shall pay all damages and costs awarded in such suit or proceeding, provided you or its agent does not materially impair or compromise the defense of such suit or proceeding.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "Applicable Law";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - This license will be governed by the laws of the State of New Jersey, without reference to conflicts of laws principles.  The United Nations Convention on Contracts for the Sale of Goods does not apply to this license.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "Export Controls";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - The Software and the underlying information and technology may not be downloaded or otherwise exported or re-exported (i) into (or to a national or resident of) Cuba, Iraq, Libya, Yugoslavia, North Korea, Iran, Syria or any other country to which the U.S. has embargoed goods; or (ii) to anyone on the U.S. Treasury Department's list of Specially Designated Nationals or the U.S. Commerce Department's Table of Deny Orders.  By downloading or using the Software, you are agreeing to the foregoing and you represent and warrant that you are not located in, under the control of, or a national or resident of any such country or on any such list.\r\n\r\n";
            SetTextWithFont(headerText, textStyleSmall);

            headerText = "Severability";
            SetTextWithFont(headerText, textStyleHeader);
            headerText = " - If any provision of this Agreement is held invalid, the remainder of this Agreement shall continue in full force and effect.";
            SetTextWithFont(headerText, textStyleSmall);
        }

        // Function to append the desired text with the desired font style
        private void SetTextWithFont(string text, Font font)
        {
            richTxtBoxLicenseAgreement.SelectionStart = richTxtBoxLicenseAgreement.TextLength;
            richTxtBoxLicenseAgreement.SelectionLength = text.Length;
            richTxtBoxLicenseAgreement.SelectionFont = font;
            richTxtBoxLicenseAgreement.AppendText(text);
        }

        public bool m_okClicked = false;

        private void btnOK_Click(object sender, EventArgs e)
        {
            m_okClicked = true;
            this.Close();
        }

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
            this.btnOK = new System.Windows.Forms.Button();
            this.richTxtBoxLicenseAgreement = new System.Windows.Forms.RichTextBox();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(512, 355);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // richTxtBoxLicenseAgreement
            // 
            this.richTxtBoxLicenseAgreement.Location = new System.Drawing.Point(12, 12);
            this.richTxtBoxLicenseAgreement.Name = "richTxtBoxLicenseAgreement";
            this.richTxtBoxLicenseAgreement.ReadOnly = true;
            this.richTxtBoxLicenseAgreement.Size = new System.Drawing.Size(575, 336);
            this.richTxtBoxLicenseAgreement.TabIndex = 2;
            this.richTxtBoxLicenseAgreement.Text = "";
            // 
            // LicenseAgreement
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(599, 385);
            this.Controls.Add(this.richTxtBoxLicenseAgreement);
            this.Controls.Add(this.btnOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "LicenseAgreement";
            this.Text = "License Agreement";
            this.Load += new System.EventHandler(this.LicenseAgreement_Load);
            this.ResumeLayout(false);
        }
        #endregion

        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.RichTextBox richTxtBoxLicenseAgreement;
    }
}
