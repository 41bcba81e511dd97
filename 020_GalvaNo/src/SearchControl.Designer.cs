using GalvaNo.Properties;
namespace GalvaNo
{
    partial class SearchControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SearchControl));
            this.tableLayoutPanelNewWithCategoryControl = new System.Windows.Forms.TableLayoutPanel();
            this.panelSearch = new System.Windows.Forms.Panel();
            this.tableLayoutPanelSeach = new System.Windows.Forms.TableLayoutPanel();
            this.buttonSearch = new System.Windows.Forms.Button();
            this.textBoxSearch = new System.Windows.Forms.TextBox();
            this.labelCategory = new System.Windows.Forms.Label();
            this.dataGridViewCategory = new GalvaNo.MyDataGridView();
            this.panelFlowLayoutPanel = new System.Windows.Forms.Panel();
            this.richTextBoxSearch = new System.Windows.Forms.RichTextBox();
            this.pictureBoxDownloading = new System.Windows.Forms.PictureBox();
            this.flowLayoutPanelTemplates = new System.Windows.Forms.FlowLayoutPanel();
            this.buttonHome = new System.Windows.Forms.Button();
            this.labelNoInternet = new System.Windows.Forms.Label();
            this.panelNewWithCategoryControl = new System.Windows.Forms.Panel();
            this.tableLayoutPanelNewWithCategoryControl.SuspendLayout();
            this.panelSearch.SuspendLayout();
            this.tableLayoutPanelSeach.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewCategory)).BeginInit();
            this.panelFlowLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxDownloading)).BeginInit();
            this.panelNewWithCategoryControl.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanelNewWithCategoryControl
            // 
            this.tableLayoutPanelNewWithCategoryControl.BackColor = System.Drawing.SystemColors.Window;
            this.tableLayoutPanelNewWithCategoryControl.ColumnCount = 4;
            this.tableLayoutPanelNewWithCategoryControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106F));
            this.tableLayoutPanelNewWithCategoryControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 80F));
            this.tableLayoutPanelNewWithCategoryControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
            this.tableLayoutPanelNewWithCategoryControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 246F));
            this.tableLayoutPanelNewWithCategoryControl.Controls.Add(this.panelSearch, 1, 0);
            this.tableLayoutPanelNewWithCategoryControl.Controls.Add(this.labelCategory, 3, 1);
            this.tableLayoutPanelNewWithCategoryControl.Controls.Add(this.dataGridViewCategory, 3, 2);
            this.tableLayoutPanelNewWithCategoryControl.Controls.Add(this.panelFlowLayoutPanel, 0, 2);
            this.tableLayoutPanelNewWithCategoryControl.Controls.Add(this.buttonHome, 0, 0);
            this.tableLayoutPanelNewWithCategoryControl.Controls.Add(this.labelNoInternet, 0, 1);
            this.tableLayoutPanelNewWithCategoryControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelNewWithCategoryControl.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelNewWithCategoryControl.Name = "tableLayoutPanelNewWithCategoryControl";
            this.tableLayoutPanelNewWithCategoryControl.RowCount = 3;
            this.tableLayoutPanelNewWithCategoryControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40F));
            this.tableLayoutPanelNewWithCategoryControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33F));
            this.tableLayoutPanelNewWithCategoryControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelNewWithCategoryControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelNewWithCategoryControl.Size = new System.Drawing.Size(847, 544);
            this.tableLayoutPanelNewWithCategoryControl.TabIndex = 0;
            // 
            // panelSearch
            // 
            this.panelSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panelSearch.Controls.Add(this.tableLayoutPanelSeach);
            this.panelSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelSearch.Location = new System.Drawing.Point(111, 5);
            this.panelSearch.Margin = new System.Windows.Forms.Padding(5);
            this.panelSearch.Name = "panelSearch";
            this.panelSearch.Size = new System.Drawing.Size(386, 30);
            this.panelSearch.TabIndex = 8;
            // 
            // tableLayoutPanelSeach
            // 
            this.tableLayoutPanelSeach.ColumnCount = 2;
            this.tableLayoutPanelSeach.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelSeach.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanelSeach.Controls.Add(this.buttonSearch, 1, 0);
            this.tableLayoutPanelSeach.Controls.Add(this.textBoxSearch, 0, 0);
            this.tableLayoutPanelSeach.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelSeach.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelSeach.Name = "tableLayoutPanelSeach";
            this.tableLayoutPanelSeach.RowCount = 1;
            this.tableLayoutPanelSeach.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelSeach.Size = new System.Drawing.Size(384, 28);
            this.tableLayoutPanelSeach.TabIndex = 7;
            // 
            // buttonSearch
            // 
            this.buttonSearch.BackColor = System.Drawing.SystemColors.Window;
            this.buttonSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonSearch.FlatAppearance.BorderSize = 0;
            this.buttonSearch.FlatAppearance.MouseDownBackColor = System.Drawing.Color.SteelBlue;
            this.buttonSearch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue;
            this.buttonSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonSearch.Image = ((System.Drawing.Image)(resources.GetObject("buttonSearch.Image")));
            this.buttonSearch.Location = new System.Drawing.Point(357, 3);
            this.buttonSearch.Name = "buttonSearch";
            this.buttonSearch.Size = new System.Drawing.Size(24, 22);
            this.buttonSearch.TabIndex = 1;
            this.buttonSearch.UseVisualStyleBackColor = false;
            this.buttonSearch.Click += new System.EventHandler(this.buttonSearch_Click);
            // 
            // textBoxSearch
            // 
            this.textBoxSearch.BackColor = System.Drawing.SystemColors.Window;
            this.textBoxSearch.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxSearch.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.textBoxSearch.Location = new System.Drawing.Point(3, 5);
            this.textBoxSearch.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.textBoxSearch.Name = "textBoxSearch";
            this.textBoxSearch.Size = new System.Drawing.Size(348, 19);
            this.textBoxSearch.TabIndex = 0;
            this.textBoxSearch.KeyDown += new System.Windows.Forms.KeyEventHandler(this.textBoxSearch_KeyDown);
            // 
            // labelCategory
            // 
            this.labelCategory.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelCategory.Location = new System.Drawing.Point(604, 40);
            this.labelCategory.Name = "labelCategory";
            this.labelCategory.Size = new System.Drawing.Size(234, 33);
            this.labelCategory.TabIndex = 9;
            this.labelCategory.Text = "Category";
            this.labelCategory.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // dataGridViewCategory
            // 
            this.dataGridViewCategory.AllowUserToAddRows = false;
            this.dataGridViewCategory.AllowUserToDeleteRows = false;
            this.dataGridViewCategory.AllowUserToResizeColumns = false;
            this.dataGridViewCategory.AllowUserToResizeRows = false;
            this.dataGridViewCategory.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridViewCategory.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dataGridViewCategory.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dataGridViewCategory.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None;
            this.dataGridViewCategory.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            this.dataGridViewCategory.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewCategory.ColumnHeadersVisible = false;
            this.dataGridViewCategory.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewCategory.Location = new System.Drawing.Point(604, 76);
            this.dataGridViewCategory.MultiSelect = false;
            this.dataGridViewCategory.Name = "dataGridViewCategory";
            this.dataGridViewCategory.ReadOnly = true;
            this.dataGridViewCategory.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            this.dataGridViewCategory.RowHeadersVisible = false;
            this.dataGridViewCategory.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridViewCategory.Size = new System.Drawing.Size(240, 465);
            this.dataGridViewCategory.TabIndex = 10;
            this.dataGridViewCategory.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewCategory_CellMouseEnter);
            this.dataGridViewCategory.CellMouseLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewCategory_CellMouseLeave);
            this.dataGridViewCategory.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridViewCategory_CellMouseUp);
            this.dataGridViewCategory.DataBindingComplete += new System.Windows.Forms.DataGridViewBindingCompleteEventHandler(this.dataGridViewCategory_DataBindingComplete);
            // 
            // panelFlowLayoutPanel
            // 
            this.tableLayoutPanelNewWithCategoryControl.SetColumnSpan(this.panelFlowLayoutPanel, 3);
            this.panelFlowLayoutPanel.Controls.Add(this.richTextBoxSearch);
            this.panelFlowLayoutPanel.Controls.Add(this.pictureBoxDownloading);
            this.panelFlowLayoutPanel.Controls.Add(this.flowLayoutPanelTemplates);
            this.panelFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelFlowLayoutPanel.Location = new System.Drawing.Point(3, 76);
            this.panelFlowLayoutPanel.Name = "panelFlowLayoutPanel";
            this.panelFlowLayoutPanel.Size = new System.Drawing.Size(595, 465);
            this.panelFlowLayoutPanel.TabIndex = 12;
            // 
            // richTextBoxSearch
            // 
            this.richTextBoxSearch.BackColor = System.Drawing.SystemColors.Window;
            this.richTextBoxSearch.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.richTextBoxSearch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.richTextBoxSearch.Location = new System.Drawing.Point(33, 58);
            this.richTextBoxSearch.Name = "richTextBoxSearch";
            this.richTextBoxSearch.ReadOnly = true;
            this.richTextBoxSearch.Size = new System.Drawing.Size(499, 152);
            this.richTextBoxSearch.TabIndex = 14;
            this.richTextBoxSearch.Text = "SEARCHING PRICE ONLINE TTEMPLATES...";
            // 
            // pictureBoxDownloading
            // 
            this.pictureBoxDownloading.Location = new System.Drawing.Point(164, 28);
            this.pictureBoxDownloading.Name = "pictureBoxDownloading";
            this.pictureBoxDownloading.Size = new System.Drawing.Size(24, 24);
            this.pictureBoxDownloading.TabIndex = 13;
            this.pictureBoxDownloading.TabStop = false;
            // 
            // flowLayoutPanelTemplates
            // 
            this.flowLayoutPanelTemplates.AutoScroll = true;
            this.flowLayoutPanelTemplates.Location = new System.Drawing.Point(17, 272);
            this.flowLayoutPanelTemplates.Name = "flowLayoutPanelTemplates";
            this.flowLayoutPanelTemplates.Size = new System.Drawing.Size(565, 156);
            this.flowLayoutPanelTemplates.TabIndex = 11;
            this.flowLayoutPanelTemplates.Visible = false;
            // 
            // buttonHome
            // 
            this.buttonHome.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonHome.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.buttonHome.FlatAppearance.BorderSize = 0;
            this.buttonHome.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonHome.Image = ((System.Drawing.Image)(resources.GetObject("buttonHome.Image")));
            this.buttonHome.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.buttonHome.Location = new System.Drawing.Point(3, 3);
            this.buttonHome.Name = "buttonHome";
            this.buttonHome.Size = new System.Drawing.Size(100, 34);
            this.buttonHome.TabIndex = 7;
            this.buttonHome.Text = "Home";
            this.buttonHome.UseVisualStyleBackColor = true;
            this.buttonHome.Click += new System.EventHandler(this.buttonHome_Click);
            this.buttonHome.MouseEnter += new System.EventHandler(this.buttonHome_MouseEnter);
            this.buttonHome.MouseLeave += new System.EventHandler(this.buttonHome_MouseLeave);
            // 
            // labelNoInternet
            // 
            this.labelNoInternet.AutoSize = true;
            this.tableLayoutPanelNewWithCategoryControl.SetColumnSpan(this.labelNoInternet, 3);
            this.labelNoInternet.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelNoInternet.ForeColor = System.Drawing.SystemColors.HotTrack;
            this.labelNoInternet.Location = new System.Drawing.Point(3, 43);
            this.labelNoInternet.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.labelNoInternet.Name = "labelNoInternet";
            this.labelNoInternet.Size = new System.Drawing.Size(308, 13);
            this.labelNoInternet.TabIndex = 13;
            this.labelNoInternet.Text = "No Internet connection. Local templates search only.";
            this.labelNoInternet.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // panelNewWithCategoryControl
            // 
            this.panelNewWithCategoryControl.Controls.Add(this.tableLayoutPanelNewWithCategoryControl);
            this.panelNewWithCategoryControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelNewWithCategoryControl.Location = new System.Drawing.Point(0, 0);
            this.panelNewWithCategoryControl.Name = "panelNewWithCategoryControl";
            this.panelNewWithCategoryControl.Size = new System.Drawing.Size(847, 544);
            this.panelNewWithCategoryControl.TabIndex = 1;
            // 
            // SearchControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panelNewWithCategoryControl);
            this.Name = "SearchControl";
            this.Size = new System.Drawing.Size(847, 544);
            this.tableLayoutPanelNewWithCategoryControl.ResumeLayout(false);
            this.tableLayoutPanelNewWithCategoryControl.PerformLayout();
            this.panelSearch.ResumeLayout(false);
            this.tableLayoutPanelSeach.ResumeLayout(false);
            this.tableLayoutPanelSeach.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewCategory)).EndInit();
            this.panelFlowLayoutPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxDownloading)).EndInit();
            this.panelNewWithCategoryControl.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelNewWithCategoryControl;
        private System.Windows.Forms.Button buttonHome;
        private System.Windows.Forms.Label labelCategory;
        private System.Windows.Forms.Panel panelSearch;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelSeach;
        private System.Windows.Forms.Button buttonSearch;
        private System.Windows.Forms.TextBox textBoxSearch;
        private MyDataGridView dataGridViewCategory;
        private System.Windows.Forms.Panel panelNewWithCategoryControl;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanelTemplates;
        private System.Windows.Forms.Panel panelFlowLayoutPanel;
        private System.Windows.Forms.PictureBox pictureBoxDownloading;
        private System.Windows.Forms.RichTextBox richTextBoxSearch;
        private System.Windows.Forms.Label labelNoInternet;
    }
}
