namespace GalvaNo
{
    partial class StartControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StartControl));
            this.tableLayoutPanelNewControl = new System.Windows.Forms.TableLayoutPanel();
            this.panelSearch = new System.Windows.Forms.Panel();
            this.tableLayoutPanelSearch = new System.Windows.Forms.TableLayoutPanel();
            this.buttonSearch = new System.Windows.Forms.Button();
            this.textBoxSearch = new System.Windows.Forms.TextBox();
            this.flowLayoutPanelTemplates = new System.Windows.Forms.FlowLayoutPanel();
            this.buttonPersonal = new System.Windows.Forms.Button();
            this.flowLayoutPanelSuggestedSearches = new System.Windows.Forms.FlowLayoutPanel();
            this.buttonFeatured = new System.Windows.Forms.Button();
            this.tableLayoutPanelNewControl.SuspendLayout();
            this.panelSearch.SuspendLayout();
            this.tableLayoutPanelSearch.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanelNewControl
            // 
            this.tableLayoutPanelNewControl.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelNewControl.ColumnCount = 5;
            this.tableLayoutPanelNewControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120F));
            this.tableLayoutPanelNewControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120F));
            this.tableLayoutPanelNewControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60F));
            this.tableLayoutPanelNewControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
            this.tableLayoutPanelNewControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
            this.tableLayoutPanelNewControl.Controls.Add(this.panelSearch, 0, 0);
            this.tableLayoutPanelNewControl.Controls.Add(this.flowLayoutPanelTemplates, 0, 4);
            this.tableLayoutPanelNewControl.Controls.Add(this.buttonPersonal, 1, 3);
            this.tableLayoutPanelNewControl.Controls.Add(this.flowLayoutPanelSuggestedSearches, 0, 1);
            this.tableLayoutPanelNewControl.Controls.Add(this.buttonFeatured, 0, 3);
            this.tableLayoutPanelNewControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelNewControl.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelNewControl.Name = "tableLayoutPanelNewControl";
            this.tableLayoutPanelNewControl.RowCount = 5;
            this.tableLayoutPanelNewControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40F));
            this.tableLayoutPanelNewControl.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelNewControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanelNewControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanelNewControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelNewControl.Size = new System.Drawing.Size(799, 585);
            this.tableLayoutPanelNewControl.TabIndex = 18;
            this.tableLayoutPanelNewControl.MouseDown += new System.Windows.Forms.MouseEventHandler(this.tableLayoutPanelNewControl_MouseDown);
            // 
            // panelSearch
            // 
            this.panelSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tableLayoutPanelNewControl.SetColumnSpan(this.panelSearch, 4);
            this.panelSearch.Controls.Add(this.tableLayoutPanelSearch);
            this.panelSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelSearch.Location = new System.Drawing.Point(5, 5);
            this.panelSearch.Margin = new System.Windows.Forms.Padding(5);
            this.panelSearch.Name = "panelSearch";
            this.panelSearch.Size = new System.Drawing.Size(676, 30);
            this.panelSearch.TabIndex = 16;
            // 
            // tableLayoutPanelSearch
            // 
            this.tableLayoutPanelSearch.ColumnCount = 2;
            this.tableLayoutPanelSearch.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelSearch.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanelSearch.Controls.Add(this.buttonSearch, 1, 0);
            this.tableLayoutPanelSearch.Controls.Add(this.textBoxSearch, 0, 0);
            this.tableLayoutPanelSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelSearch.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelSearch.Name = "tableLayoutPanelSearch";
            this.tableLayoutPanelSearch.RowCount = 1;
            this.tableLayoutPanelSearch.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelSearch.Size = new System.Drawing.Size(674, 28);
            this.tableLayoutPanelSearch.TabIndex = 15;
            // 
            // buttonSearch
            // 
            this.buttonSearch.BackColor = System.Drawing.Color.Transparent;
            this.buttonSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonSearch.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control;
            this.buttonSearch.FlatAppearance.BorderSize = 0;
            this.buttonSearch.FlatAppearance.MouseDownBackColor = System.Drawing.Color.SteelBlue;
            this.buttonSearch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue;
            this.buttonSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonSearch.Image = ((System.Drawing.Image)(resources.GetObject("buttonSearch.Image")));
            this.buttonSearch.Location = new System.Drawing.Point(647, 3);
            this.buttonSearch.Name = "buttonSearch";
            this.buttonSearch.Size = new System.Drawing.Size(24, 22);
            this.buttonSearch.TabIndex = 1;
            this.buttonSearch.UseVisualStyleBackColor = false;
            this.buttonSearch.Click += new System.EventHandler(this.buttonSearch_Click);
            // 
            // textBoxSearch
            // 
            this.textBoxSearch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxSearch.BackColor = System.Drawing.Color.White;
            this.textBoxSearch.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxSearch.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.textBoxSearch.Location = new System.Drawing.Point(3, 6);
            this.textBoxSearch.Name = "textBoxSearch";
            this.textBoxSearch.Size = new System.Drawing.Size(638, 15);
            this.textBoxSearch.TabIndex = 0;
            this.textBoxSearch.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBoxSearch_KeyPress);
            // 
            // flowLayoutPanelTemplates
            // 
            this.flowLayoutPanelTemplates.AutoScroll = true;
            this.tableLayoutPanelNewControl.SetColumnSpan(this.flowLayoutPanelTemplates, 5);
            this.flowLayoutPanelTemplates.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flowLayoutPanelTemplates.Location = new System.Drawing.Point(3, 109);
            this.flowLayoutPanelTemplates.Name = "flowLayoutPanelTemplates";
            this.flowLayoutPanelTemplates.Size = new System.Drawing.Size(793, 473);
            this.flowLayoutPanelTemplates.TabIndex = 12;
            this.flowLayoutPanelTemplates.MouseDown += new System.Windows.Forms.MouseEventHandler(this.flowLayoutPanelTemplates_MouseDown);
            // 
            // buttonPersonal
            // 
            this.buttonPersonal.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonPersonal.FlatAppearance.BorderSize = 0;
            this.buttonPersonal.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent;
            this.buttonPersonal.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent;
            this.buttonPersonal.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonPersonal.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonPersonal.Location = new System.Drawing.Point(123, 79);
            this.buttonPersonal.Name = "buttonPersonal";
            this.buttonPersonal.Size = new System.Drawing.Size(114, 24);
            this.buttonPersonal.TabIndex = 13;
            this.buttonPersonal.Text = "PERSONAL";
            this.buttonPersonal.UseVisualStyleBackColor = true;
            this.buttonPersonal.Click += new System.EventHandler(this.buttonPersonal_Click);
            this.buttonPersonal.MouseEnter += new System.EventHandler(this.buttonPersonal_MouseEnter);
            this.buttonPersonal.MouseLeave += new System.EventHandler(this.buttonPersonal_MouseLeave);
            // 
            // flowLayoutPanelSuggestedSearches
            // 
            this.flowLayoutPanelSuggestedSearches.AutoSize = true;
            this.tableLayoutPanelNewControl.SetColumnSpan(this.flowLayoutPanelSuggestedSearches, 3);
            this.flowLayoutPanelSuggestedSearches.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flowLayoutPanelSuggestedSearches.Location = new System.Drawing.Point(3, 43);
            this.flowLayoutPanelSuggestedSearches.Name = "flowLayoutPanelSuggestedSearches";
            this.flowLayoutPanelSuggestedSearches.Size = new System.Drawing.Size(569, 1);
            this.flowLayoutPanelSuggestedSearches.TabIndex = 14;
            // 
            // buttonFeatured
            // 
            this.buttonFeatured.AutoSize = true;
            this.buttonFeatured.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonFeatured.FlatAppearance.BorderSize = 0;
            this.buttonFeatured.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent;
            this.buttonFeatured.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent;
            this.buttonFeatured.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonFeatured.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonFeatured.Location = new System.Drawing.Point(3, 79);
            this.buttonFeatured.Name = "buttonFeatured";
            this.buttonFeatured.Size = new System.Drawing.Size(114, 24);
            this.buttonFeatured.TabIndex = 11;
            this.buttonFeatured.Text = "FEATURED";
            this.buttonFeatured.UseVisualStyleBackColor = true;
            this.buttonFeatured.Click += new System.EventHandler(this.buttonFeatured_Click);
            this.buttonFeatured.MouseEnter += new System.EventHandler(this.buttonFeatured_MouseEnter);
            this.buttonFeatured.MouseLeave += new System.EventHandler(this.buttonFeatured_MouseLeave);
            // 
            // StartControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.tableLayoutPanelNewControl);
            this.Name = "StartControl";
            this.Size = new System.Drawing.Size(799, 585);
            this.tableLayoutPanelNewControl.ResumeLayout(false);
            this.tableLayoutPanelNewControl.PerformLayout();
            this.panelSearch.ResumeLayout(false);
            this.tableLayoutPanelSearch.ResumeLayout(false);
            this.tableLayoutPanelSearch.PerformLayout();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelNewControl;
        private System.Windows.Forms.Panel panelSearch;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelSearch;
        private System.Windows.Forms.Button buttonSearch;
        private System.Windows.Forms.TextBox textBoxSearch;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanelTemplates;
        private System.Windows.Forms.Button buttonPersonal;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanelSuggestedSearches;
        private System.Windows.Forms.Button buttonFeatured;
    }
}
