namespace GalvaNo
{
    partial class TemplateDetailControl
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TemplateDetailControl));
            this.pictureBoxTemplate = new System.Windows.Forms.PictureBox();
            this.tableLayoutPanelTemplateDetail = new System.Windows.Forms.TableLayoutPanel();
            this.panelTemplatePicture = new System.Windows.Forms.Panel();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.richTextBoxMetaData = new System.Windows.Forms.RichTextBox();
            this.btnCreate = new SquareButtonControl();
            this.nextTemplateBtn = new System.Windows.Forms.Button();
            this.prevTemplateBtn = new System.Windows.Forms.Button();
            this.pictureBoxClose = new System.Windows.Forms.PictureBox();
            this.panelTreeArea = new System.Windows.Forms.Panel();
            this.treePreview = new System.Windows.Forms.TreeView();
            this.labelNoPreview = new System.Windows.Forms.Label();
            this.demoImageList = new System.Windows.Forms.ImageList(this.components);
            this.panelTemplateDetail = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxTemplate)).BeginInit();
            this.tableLayoutPanelTemplateDetail.SuspendLayout();
            this.panelTemplatePicture.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxClose)).BeginInit();
            this.panelTreeArea.SuspendLayout();
            this.panelTemplateDetail.SuspendLayout();
            this.SuspendLayout();
            // 
            // pictureBoxTemplate
            // 
            this.pictureBoxTemplate.Location = new System.Drawing.Point(10, 10);
            this.pictureBoxTemplate.Margin = new System.Windows.Forms.Padding(20, 3, 3, 3);
            this.pictureBoxTemplate.Name = "pictureBoxTemplate";
            this.pictureBoxTemplate.Size = new System.Drawing.Size(128, 170);
            this.pictureBoxTemplate.TabIndex = 4;
            this.pictureBoxTemplate.TabStop = false;
            // 
            // tableLayoutPanelTemplateDetail
            // 
            this.tableLayoutPanelTemplateDetail.BackColor = System.Drawing.SystemColors.Window;
            this.tableLayoutPanelTemplateDetail.ColumnCount = 5;
            this.tableLayoutPanelTemplateDetail.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelTemplateDetail.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 155F));
            this.tableLayoutPanelTemplateDetail.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40F));
            this.tableLayoutPanelTemplateDetail.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60F));
            this.tableLayoutPanelTemplateDetail.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 26F));
            this.tableLayoutPanelTemplateDetail.Controls.Add(this.panelTemplatePicture, 1, 1);
            this.tableLayoutPanelTemplateDetail.Controls.Add(this.tableLayoutPanel1, 2, 1);
            this.tableLayoutPanelTemplateDetail.Controls.Add(this.nextTemplateBtn, 4, 1);
            this.tableLayoutPanelTemplateDetail.Controls.Add(this.prevTemplateBtn, 0, 1);
            this.tableLayoutPanelTemplateDetail.Controls.Add(this.pictureBoxClose, 4, 0);
            this.tableLayoutPanelTemplateDetail.Controls.Add(this.panelTreeArea, 3, 1);
            this.tableLayoutPanelTemplateDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelTemplateDetail.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelTemplateDetail.Name = "tableLayoutPanelTemplateDetail";
            this.tableLayoutPanelTemplateDetail.RowCount = 3;
            this.tableLayoutPanelTemplateDetail.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelTemplateDetail.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelTemplateDetail.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelTemplateDetail.Size = new System.Drawing.Size(883, 629);
            this.tableLayoutPanelTemplateDetail.TabIndex = 7;
            // 
            // panelTemplatePicture
            // 
            this.panelTemplatePicture.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.panelTemplatePicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panelTemplatePicture.Controls.Add(this.pictureBoxTemplate);
            this.panelTemplatePicture.Location = new System.Drawing.Point(28, 23);
            this.panelTemplatePicture.Name = "panelTemplatePicture";
            this.panelTemplatePicture.Size = new System.Drawing.Size(149, 192);
            this.panelTemplatePicture.TabIndex = 8;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.richTextBoxMetaData, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.btnCreate, 0, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(183, 23);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 479F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(264, 583);
            this.tableLayoutPanel1.TabIndex = 10;
            // 
            // richTextBoxMetaData
            // 
            this.richTextBoxMetaData.BackColor = System.Drawing.Color.White;
            this.richTextBoxMetaData.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.richTextBoxMetaData.Dock = System.Windows.Forms.DockStyle.Fill;
            this.richTextBoxMetaData.Location = new System.Drawing.Point(3, 3);
            this.richTextBoxMetaData.Name = "richTextBoxMetaData";
            this.richTextBoxMetaData.ReadOnly = true;
            this.richTextBoxMetaData.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical;
            this.richTextBoxMetaData.Size = new System.Drawing.Size(258, 473);
            this.richTextBoxMetaData.TabIndex = 9;
            this.richTextBoxMetaData.Text = "";
            // 
            // btnCreate
            // 
            this.btnCreate.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.btnCreate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.btnCreate.Location = new System.Drawing.Point(10, 490);
            this.btnCreate.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.btnCreate.Name = "btnCreate";
            this.btnCreate.Size = new System.Drawing.Size(82, 81);
            this.btnCreate.TabIndex = 6;
            // 
            // nextTemplateBtn
            // 
            this.nextTemplateBtn.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.nextTemplateBtn.BackColor = System.Drawing.SystemColors.Window;
            this.nextTemplateBtn.Image = global::GalvaNo.Properties.Resources.Next;
            this.nextTemplateBtn.Location = new System.Drawing.Point(859, 217);
            this.nextTemplateBtn.Name = "nextTemplateBtn";
            this.nextTemplateBtn.Size = new System.Drawing.Size(21, 195);
            this.nextTemplateBtn.TabIndex = 11;
            this.nextTemplateBtn.UseVisualStyleBackColor = false;
            this.nextTemplateBtn.Click += new System.EventHandler(this.nextTemplateBtn_Click);
            // 
            // prevTemplateBtn
            // 
            this.prevTemplateBtn.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.prevTemplateBtn.BackColor = System.Drawing.SystemColors.Window;
            this.prevTemplateBtn.Image = global::GalvaNo.Properties.Resources.Previous;
            this.prevTemplateBtn.Location = new System.Drawing.Point(3, 217);
            this.prevTemplateBtn.Name = "prevTemplateBtn";
            this.prevTemplateBtn.Size = new System.Drawing.Size(19, 195);
            this.prevTemplateBtn.TabIndex = 12;
            this.prevTemplateBtn.UseVisualStyleBackColor = false;
            this.prevTemplateBtn.Click += new System.EventHandler(this.prevTemplateBtn_Click);
            // 
            // pictureBoxClose
            // 
            this.pictureBoxClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBoxClose.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxClose.Image")));
            this.pictureBoxClose.Location = new System.Drawing.Point(864, 3);
            this.pictureBoxClose.Margin = new System.Windows.Forms.Padding(0, 3, 3, 0);
            this.pictureBoxClose.Name = "pictureBoxClose";
            this.pictureBoxClose.Size = new System.Drawing.Size(16, 16);
            this.pictureBoxClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBoxClose.TabIndex = 9;
            this.pictureBoxClose.TabStop = false;
            this.pictureBoxClose.Click += new System.EventHandler(this.pictureBoxClose_Click);
            this.pictureBoxClose.MouseEnter += new System.EventHandler(this.pictureBoxClose_MouseEnter);
            this.pictureBoxClose.MouseLeave += new System.EventHandler(this.pictureBoxClose_MouseLeave);
            // 
            // panelTreeArea
            // 
            this.panelTreeArea.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.panelTreeArea.Controls.Add(this.treePreview);
            this.panelTreeArea.Controls.Add(this.labelNoPreview);
            this.panelTreeArea.Location = new System.Drawing.Point(450, 20);
            this.panelTreeArea.Margin = new System.Windows.Forms.Padding(0);
            this.panelTreeArea.Name = "panelTreeArea";
            this.panelTreeArea.Size = new System.Drawing.Size(406, 589);
            this.panelTreeArea.TabIndex = 15;
            // 
            // treePreview
            // 
            this.treePreview.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.treePreview.HideSelection = false;
            this.treePreview.Indent = 19;
            this.treePreview.ItemHeight = 20;
            this.treePreview.Location = new System.Drawing.Point(0, 0);
            this.treePreview.Name = "treePreview";
            this.treePreview.Size = new System.Drawing.Size(406, 589);
            this.treePreview.TabIndex = 13;
            this.treePreview.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.treePreview_AfterCheck);
            // 
            // labelNoPreview
            // 
            this.labelNoPreview.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.labelNoPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.labelNoPreview.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelNoPreview.Location = new System.Drawing.Point(0, 0);
            this.labelNoPreview.Margin = new System.Windows.Forms.Padding(3);
            this.labelNoPreview.Name = "labelNoPreview";
            this.labelNoPreview.Size = new System.Drawing.Size(406, 589);
            this.labelNoPreview.TabIndex = 14;
            this.labelNoPreview.Text = "No Preview Available";
            this.labelNoPreview.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.labelNoPreview.Visible = false;
            // 
            // demoImageList
            // 
            this.demoImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("demoImageList.ImageStream")));
            this.demoImageList.TransparentColor = System.Drawing.Color.Transparent;
            this.demoImageList.Images.SetKeyName(0, "Assembly");
            this.demoImageList.Images.SetKeyName(1, "Hardware Component");
            this.demoImageList.Images.SetKeyName(2, "Software Component");
            this.demoImageList.Images.SetKeyName(3, "System Folder");
            this.demoImageList.Images.SetKeyName(4, "System");
            // 
            // panelTemplateDetail
            // 
            this.panelTemplateDetail.BackColor = System.Drawing.SystemColors.Window;
            this.panelTemplateDetail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panelTemplateDetail.Controls.Add(this.tableLayoutPanelTemplateDetail);
            this.panelTemplateDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelTemplateDetail.Location = new System.Drawing.Point(0, 0);
            this.panelTemplateDetail.Name = "panelTemplateDetail";
            this.panelTemplateDetail.Size = new System.Drawing.Size(885, 631);
            this.panelTemplateDetail.TabIndex = 8;
            // 
            // TemplateDetailControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(885, 631);
            this.Controls.Add(this.panelTemplateDetail);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "TemplateDetailControl";
            this.Text = "TruePlanning 16.4";
            this.Load += new System.EventHandler(this.TemplateDetailControl_Load);
            this.Shown += new System.EventHandler(this.TemplateDetailControl_Shown);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxTemplate)).EndInit();
            this.tableLayoutPanelTemplateDetail.ResumeLayout(false);
            this.panelTemplatePicture.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxClose)).EndInit();
            this.panelTreeArea.ResumeLayout(false);
            this.panelTemplateDetail.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.PictureBox pictureBoxTemplate;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelTemplateDetail;
        private System.Windows.Forms.Panel panelTemplatePicture;
        private System.Windows.Forms.Panel panelTemplateDetail;
        private System.Windows.Forms.PictureBox pictureBoxClose;
        private SquareButtonControl btnCreate;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.RichTextBox richTextBoxMetaData;
        private System.Windows.Forms.Button nextTemplateBtn;
        private System.Windows.Forms.Button prevTemplateBtn;
        private System.Windows.Forms.TreeView treePreview;
        private System.Windows.Forms.ImageList demoImageList;
        private System.Windows.Forms.Label labelNoPreview;
        private System.Windows.Forms.Panel panelTreeArea;
    }
}
