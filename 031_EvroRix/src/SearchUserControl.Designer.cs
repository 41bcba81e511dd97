namespace EvroRix
{
    partial class SearchUserControl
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
            this.kryptonPanelSearch = new Krypton.Toolkit.KryptonPanel();
            this.kryptonGroupBoxYourSearch = new Krypton.Toolkit.KryptonGroupBox();
            this.mySplitContainerSearch = new MySplitContainer();
            this.myTreeViewWithButtonFilter = new MyTreeViewWithButton();
            this.myTreeViewNYS = new MyTreeView();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonPanelSearch)).BeginInit();
            this.kryptonPanelSearch.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonGroupBoxYourSearch)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonGroupBoxYourSearch.Panel)).BeginInit();
            this.kryptonGroupBoxYourSearch.Panel.SuspendLayout();
            this.kryptonGroupBoxYourSearch.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerSearch)).BeginInit();
            this.mySplitContainerSearch.Panel1.SuspendLayout();
            this.mySplitContainerSearch.Panel2.SuspendLayout();
            this.mySplitContainerSearch.SuspendLayout();
            this.SuspendLayout();
            // 
            // kryptonPanelSearch
            // 
            this.kryptonPanelSearch.Controls.Add(this.kryptonGroupBoxYourSearch);
            this.kryptonPanelSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonPanelSearch.Location = new System.Drawing.Point(0, 0);
            this.kryptonPanelSearch.Name = "kryptonPanelSearch";
            this.kryptonPanelSearch.Size = new System.Drawing.Size(292, 548);
            this.kryptonPanelSearch.TabIndex = 0;
            // 
            // kryptonGroupBoxYourSearch
            // 
            this.kryptonGroupBoxYourSearch.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.kryptonGroupBoxYourSearch.Location = new System.Drawing.Point(3, 0);
            this.kryptonGroupBoxYourSearch.Name = "kryptonGroupBoxYourSearch";
            // 
            // kryptonGroupBoxYourSearch.Panel
            // 
            this.kryptonGroupBoxYourSearch.Panel.Controls.Add(this.mySplitContainerSearch);
            this.kryptonGroupBoxYourSearch.Size = new System.Drawing.Size(286, 545);
            this.kryptonGroupBoxYourSearch.TabIndex = 0;
            this.kryptonGroupBoxYourSearch.Values.Heading = "Your Search";
            // 
            // mySplitContainerSearch
            // 
            this.mySplitContainerSearch.Cursor = System.Windows.Forms.Cursors.Default;
            this.mySplitContainerSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mySplitContainerSearch.Location = new System.Drawing.Point(0, 0);
            this.mySplitContainerSearch.Name = "mySplitContainerSearch";
            this.mySplitContainerSearch.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // mySplitContainerSearch.Panel1
            // 
            this.mySplitContainerSearch.Panel1.Controls.Add(ApplicationSpace.ElementHostFilter);
            // 
            // mySplitContainerSearch.Panel2
            // 
            this.mySplitContainerSearch.Panel2.Controls.Add(ApplicationSpace.ElementHostNYS);
            this.mySplitContainerSearch.Size = new System.Drawing.Size(282, 521);
            this.mySplitContainerSearch.SplitterDistance = 179;
            this.mySplitContainerSearch.TabIndex = 0;
            // 
            // elementHostFilter
            // 
            ApplicationSpace.ElementHostFilter.Dock = System.Windows.Forms.DockStyle.Fill;
            ApplicationSpace.ElementHostFilter.Location = new System.Drawing.Point(0, 0);
            ApplicationSpace.ElementHostFilter.Name = "elementHostFilter";
            ApplicationSpace.ElementHostFilter.Size = new System.Drawing.Size(282, 179);
            ApplicationSpace.ElementHostFilter.TabIndex = 2;
            ApplicationSpace.ElementHostFilter.Text = "elementHostFilter";
            ApplicationSpace.ElementHostFilter.Child = this.myTreeViewWithButtonFilter;
            // 
            // elementHostNYS
            // 
            ApplicationSpace.ElementHostNYS.Dock = System.Windows.Forms.DockStyle.Fill;
            ApplicationSpace.ElementHostNYS.Location = new System.Drawing.Point(0, 0);
            ApplicationSpace.ElementHostNYS.Name = "elementHostNYS";
            ApplicationSpace.ElementHostNYS.Size = new System.Drawing.Size(282, 337);
            ApplicationSpace.ElementHostNYS.TabIndex = 0;
            ApplicationSpace.ElementHostNYS.Text = "elementHostNYS";
            ApplicationSpace.ElementHostNYS.Child = this.myTreeViewNYS;
            // 
            // SearchUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.kryptonPanelSearch);
            this.Name = "SearchUserControl";
            this.Size = new System.Drawing.Size(292, 548);
            this.Load += new System.EventHandler(this.Search_Load);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonPanelSearch)).EndInit();
            this.kryptonPanelSearch.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonGroupBoxYourSearch.Panel)).EndInit();
            this.kryptonGroupBoxYourSearch.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonGroupBoxYourSearch)).EndInit();
            this.kryptonGroupBoxYourSearch.ResumeLayout(false);
            this.mySplitContainerSearch.Panel1.ResumeLayout(false);
            this.mySplitContainerSearch.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mySplitContainerSearch)).EndInit();
            this.mySplitContainerSearch.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private Krypton.Toolkit.KryptonPanel kryptonPanelSearch;
        private MySplitContainer mySplitContainerSearch;
        private Krypton.Toolkit.KryptonGroupBox kryptonGroupBoxYourSearch;
        private MyTreeView myTreeViewNYS;
        private MyTreeViewWithButton myTreeViewWithButtonFilter;
    }
}
