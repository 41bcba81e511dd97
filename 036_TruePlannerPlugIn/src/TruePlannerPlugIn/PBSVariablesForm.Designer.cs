namespace TruePlannerPlugIn
{
    partial class PBSVariablesForm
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
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PBSVariablesForm));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.treeViewProjectPBS = new System.Windows.Forms.TreeView();
            this.varsPanel = new System.Windows.Forms.Panel();
            this.comboBoxIOType = new System.Windows.Forms.ComboBox();
            this.labelIOType = new System.Windows.Forms.Label();
            this.dataGridViewVariables = new System.Windows.Forms.DataGridView();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.buttonOK = new System.Windows.Forms.Button();
            this.hideCheckBox = new System.Windows.Forms.CheckBox();
            this.filterTextBox = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.unselectAllButton = new System.Windows.Forms.Button();
            this.selectAllButton = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.varsPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewVariables)).BeginInit();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.treeViewProjectPBS);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.varsPanel);
            this.splitContainer1.Size = new System.Drawing.Size(954, 668);
            this.splitContainer1.SplitterDistance = 318;
            this.splitContainer1.TabIndex = 0;
            // 
            // treeViewProjectPBS
            // 
            this.treeViewProjectPBS.Dock = System.Windows.Forms.DockStyle.Fill;
            this.treeViewProjectPBS.Location = new System.Drawing.Point(0, 0);
            this.treeViewProjectPBS.Name = "treeViewProjectPBS";
            this.treeViewProjectPBS.Size = new System.Drawing.Size(318, 668);
            this.treeViewProjectPBS.TabIndex = 0;
            this.treeViewProjectPBS.BeforeCheck += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeViewProjectPBS_BeforeCheck);
            this.treeViewProjectPBS.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.treeViewProjectPBS_AfterCheck);
            this.treeViewProjectPBS.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeViewProjectPBS_AfterSelect);
            // 
            // varsPanel
            // 
            this.varsPanel.Controls.Add(this.comboBoxIOType);
            this.varsPanel.Controls.Add(this.labelIOType);
            this.varsPanel.Controls.Add(this.dataGridViewVariables);
            this.varsPanel.Controls.Add(this.buttonCancel);
            this.varsPanel.Controls.Add(this.buttonOK);
            this.varsPanel.Controls.Add(this.hideCheckBox);
            this.varsPanel.Controls.Add(this.filterTextBox);
            this.varsPanel.Controls.Add(this.label6);
            this.varsPanel.Controls.Add(this.label5);
            this.varsPanel.Controls.Add(this.unselectAllButton);
            this.varsPanel.Controls.Add(this.selectAllButton);
            this.varsPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.varsPanel.Location = new System.Drawing.Point(0, 0);
            this.varsPanel.Name = "varsPanel";
            this.varsPanel.Size = new System.Drawing.Size(632, 668);
            this.varsPanel.TabIndex = 11;
            // 
            // comboBoxIOType
            // 
            this.comboBoxIOType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.comboBoxIOType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxIOType.FormattingEnabled = true;
            this.comboBoxIOType.Items.AddRange(new object[] {
            "All",
            "Input",
            "Output",
            "Attribute"});
            this.comboBoxIOType.Location = new System.Drawing.Point(358, 642);
            this.comboBoxIOType.Name = "comboBoxIOType";
            this.comboBoxIOType.Size = new System.Drawing.Size(66, 21);
            this.comboBoxIOType.TabIndex = 11;
            this.comboBoxIOType.SelectedIndexChanged += new System.EventHandler(this.comboBoxIOType_SelectedIndexChanged);
            // 
            // labelIOType
            // 
            this.labelIOType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.labelIOType.AutoSize = true;
            this.labelIOType.Location = new System.Drawing.Point(310, 646);
            this.labelIOType.Name = "labelIOType";
            this.labelIOType.Size = new System.Drawing.Size(45, 13);
            this.labelIOType.TabIndex = 10;
            this.labelIOType.Text = "IOType:";
            // 
            // dataGridViewVariables
            // 
            this.dataGridViewVariables.AllowUserToAddRows = false;
            this.dataGridViewVariables.AllowUserToDeleteRows = false;
            this.dataGridViewVariables.AllowUserToResizeRows = false;
            this.dataGridViewVariables.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridViewVariables.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dataGridViewVariables.BackgroundColor = System.Drawing.Color.White;
            this.dataGridViewVariables.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewVariables.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dataGridViewVariables.Location = new System.Drawing.Point(6, 27);
            this.dataGridViewVariables.Name = "dataGridViewVariables";
            this.dataGridViewVariables.RowHeadersVisible = false;
            this.dataGridViewVariables.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridViewVariables.Size = new System.Drawing.Size(624, 609);
            this.dataGridViewVariables.TabIndex = 9;
            this.dataGridViewVariables.DataSourceChanged += new System.EventHandler(this.dataGridViewVariables_DataSourceChanged);
            this.dataGridViewVariables.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridViewVariables_CellMouseUp);
            this.dataGridViewVariables.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewVariables_CellValueChanged);
            // 
            // buttonCancel
            // 
            this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCancel.Location = new System.Drawing.Point(568, 642);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(62, 23);
            this.buttonCancel.TabIndex = 8;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // buttonOK
            // 
            this.buttonOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonOK.Location = new System.Drawing.Point(504, 642);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(62, 23);
            this.buttonOK.TabIndex = 7;
            this.buttonOK.Text = "OK";
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // hideCheckBox
            // 
            this.hideCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.hideCheckBox.AutoSize = true;
            this.hideCheckBox.Location = new System.Drawing.Point(473, 7);
            this.hideCheckBox.Name = "hideCheckBox";
            this.hideCheckBox.Size = new System.Drawing.Size(154, 17);
            this.hideCheckBox.TabIndex = 6;
            this.hideCheckBox.Text = "Hide variables not selected";
            this.hideCheckBox.UseVisualStyleBackColor = true;
            this.hideCheckBox.CheckedChanged += new System.EventHandler(this.hideCheckBox_CheckedChanged);
            // 
            // filterTextBox
            // 
            this.filterTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.filterTextBox.Location = new System.Drawing.Point(191, 644);
            this.filterTextBox.Name = "filterTextBox";
            this.filterTextBox.Size = new System.Drawing.Size(113, 20);
            this.filterTextBox.TabIndex = 5;
            this.filterTextBox.TextChanged += new System.EventHandler(this.filterTextBox_TextChanged);
            // 
            // label6
            // 
            this.label6.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(155, 647);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(32, 13);
            this.label6.TabIndex = 4;
            this.label6.Text = "Filter:";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(5, 7);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(216, 13);
            this.label5.TabIndex = 3;
            this.label5.Text = "Check variables to import from the list below:";
            // 
            // unselectAllButton
            // 
            this.unselectAllButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.unselectAllButton.Location = new System.Drawing.Point(70, 642);
            this.unselectAllButton.Name = "unselectAllButton";
            this.unselectAllButton.Size = new System.Drawing.Size(73, 23);
            this.unselectAllButton.TabIndex = 1;
            this.unselectAllButton.Text = "Unselect All";
            this.unselectAllButton.UseVisualStyleBackColor = true;
            this.unselectAllButton.Click += new System.EventHandler(this.unselectAllButton_Click);
            // 
            // selectAllButton
            // 
            this.selectAllButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.selectAllButton.Location = new System.Drawing.Point(3, 642);
            this.selectAllButton.Name = "selectAllButton";
            this.selectAllButton.Size = new System.Drawing.Size(62, 23);
            this.selectAllButton.TabIndex = 1;
            this.selectAllButton.Text = "Select All";
            this.selectAllButton.UseVisualStyleBackColor = true;
            this.selectAllButton.Click += new System.EventHandler(this.selectAllButton_Click);
            // 
            // PBSVariablesForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(954, 668);
            this.Controls.Add(this.splitContainer1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "PBSVariablesForm";
            this.Text = "PBSVariablesForm";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PBSVariablesForm_FormClosing);
            this.Shown += new System.EventHandler(this.PBSVariablesForm_Shown);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.varsPanel.ResumeLayout(false);
            this.varsPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewVariables)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.Panel varsPanel;
        private System.Windows.Forms.CheckBox hideCheckBox;
        private System.Windows.Forms.TextBox filterTextBox;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Button unselectAllButton;
        private System.Windows.Forms.Button selectAllButton;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.TreeView treeViewProjectPBS;
        private System.Windows.Forms.DataGridView dataGridViewVariables;
        private System.Windows.Forms.ComboBox comboBoxIOType;
        private System.Windows.Forms.Label labelIOType;
    }
}
