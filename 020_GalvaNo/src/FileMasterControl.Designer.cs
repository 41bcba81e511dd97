namespace GalvaNo
{
    partial class FileMasterControl
    {
        /// <summary> 
        /// 設計工具所需的變數。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// 清除任何使用中的資源。
        /// </summary>
        /// <param name="disposing">如果應該處置受控資源則為 true，否則為 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            if (_newMasterControl != null && !_newMasterControl.IsDisposed)
            {
                _newMasterControl.Dispose();
            }
            if (_openControl != null && !_openControl.IsDisposed)
            {
                _openControl.Dispose();
            }
            if (_saveAsControl != null && !_saveAsControl.IsDisposed)
            {
                _saveAsControl.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 元件設計工具產生的程式碼

        /// <summary> 
        /// 此為設計工具支援所需的方法 - 請勿使用程式碼編輯器
        /// 修改這個方法的內容。
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanelFileMasterControl = new System.Windows.Forms.TableLayoutPanel();
            this.panelFileMenu = new System.Windows.Forms.Panel();
            this.tableLayoutPanelFileMenu = new System.Windows.Forms.TableLayoutPanel();
            this.panelSeparator1 = new System.Windows.Forms.Panel();
            this.fileLabelOpen = new GalvaNo.FileLabel();
            this.pictureBoxCancel = new System.Windows.Forms.PictureBox();
            this.fileLabelNew = new GalvaNo.FileLabel();
            this.fileLabelSave = new GalvaNo.FileLabel();
            this.fileLabelSaveAs = new GalvaNo.FileLabel();
            this.fileLabelImport = new GalvaNo.FileLabel();
            this.fileLabelExport = new GalvaNo.FileLabel();
            this.fileLabelPrint = new GalvaNo.FileLabel();
            this.fileLabelSharing = new GalvaNo.FileLabel();
            this.fileLabelClose = new GalvaNo.FileLabel();
            this.fileLabelAccount = new GalvaNo.FileLabel();
            this.fileLabelOptions = new GalvaNo.FileLabel();
            this.panelFileMasterControl = new System.Windows.Forms.Panel();
            this.tableLayoutPanelFileMasterControl.SuspendLayout();
            this.panelFileMenu.SuspendLayout();
            this.tableLayoutPanelFileMenu.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxCancel)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanelFileMasterControl
            // 
            this.tableLayoutPanelFileMasterControl.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelFileMasterControl.ColumnCount = 2;
            this.tableLayoutPanelFileMasterControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130F));
            this.tableLayoutPanelFileMasterControl.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelFileMasterControl.Controls.Add(this.panelFileMenu, 0, 0);
            this.tableLayoutPanelFileMasterControl.Controls.Add(this.panelFileMasterControl, 1, 0);
            this.tableLayoutPanelFileMasterControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelFileMasterControl.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelFileMasterControl.Name = "tableLayoutPanelFileMasterControl";
            this.tableLayoutPanelFileMasterControl.RowCount = 1;
            this.tableLayoutPanelFileMasterControl.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelFileMasterControl.Size = new System.Drawing.Size(1239, 781);
            this.tableLayoutPanelFileMasterControl.TabIndex = 0;
            // 
            // panelFileMenu
            // 
            this.panelFileMenu.BackColor = System.Drawing.Color.SteelBlue;
            this.panelFileMenu.Controls.Add(this.tableLayoutPanelFileMenu);
            this.panelFileMenu.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelFileMenu.Location = new System.Drawing.Point(3, 3);
            this.panelFileMenu.Name = "panelFileMenu";
            this.panelFileMenu.Size = new System.Drawing.Size(124, 775);
            this.panelFileMenu.TabIndex = 0;
            // 
            // tableLayoutPanelFileMenu
            // 
            this.tableLayoutPanelFileMenu.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelFileMenu.ColumnCount = 1;
            this.tableLayoutPanelFileMenu.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelFileMenu.Controls.Add(this.panelSeparator1, 0, 10);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelOpen, 0, 2);
            this.tableLayoutPanelFileMenu.Controls.Add(this.pictureBoxCancel, 0, 0);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelNew, 0, 1);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelSave, 0, 3);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelSaveAs, 0, 4);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelImport, 0, 5);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelExport, 0, 6);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelPrint, 0, 7);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelSharing, 0, 8);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelClose, 0, 9);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelAccount, 0, 12);
            this.tableLayoutPanelFileMenu.Controls.Add(this.fileLabelOptions, 0, 13);
            this.tableLayoutPanelFileMenu.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelFileMenu.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelFileMenu.Name = "tableLayoutPanelFileMenu";
            this.tableLayoutPanelFileMenu.RowCount = 19;
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 51F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 59F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 12F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 11F));
            this.tableLayoutPanelFileMenu.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelFileMenu.Size = new System.Drawing.Size(124, 775);
            this.tableLayoutPanelFileMenu.TabIndex = 0;
            // 
            // panelSeparator1
            // 
            this.panelSeparator1.BackColor = System.Drawing.Color.LightBlue;
            this.panelSeparator1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelSeparator1.Location = new System.Drawing.Point(20, 486);
            this.panelSeparator1.Margin = new System.Windows.Forms.Padding(20, 3, 20, 3);
            this.panelSeparator1.Name = "panelSeparator1";
            this.panelSeparator1.Size = new System.Drawing.Size(84, 1);
            this.panelSeparator1.TabIndex = 13;
            // 
            // fileLabelOpen
            // 
            this.fileLabelOpen.AutoSize = true;
            this.fileLabelOpen.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelOpen.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelOpen.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelOpen.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelOpen.IsSelected = false;
            this.fileLabelOpen.Location = new System.Drawing.Point(3, 96);
            this.fileLabelOpen.Name = "fileLabelOpen";
            this.fileLabelOpen.Size = new System.Drawing.Size(118, 48);
            this.fileLabelOpen.TabIndex = 2;
            this.fileLabelOpen.Text = "Open";
            this.fileLabelOpen.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelOpen.Click += fileLabelOpen_Click;
            // 
            // pictureBoxCancel
            // 
            this.pictureBoxCancel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pictureBoxCancel.Image = global::GalvaNo.Properties.Resources.cancel;
            this.pictureBoxCancel.Location = new System.Drawing.Point(20, 10);
            this.pictureBoxCancel.Margin = new System.Windows.Forms.Padding(20, 10, 3, 3);
            this.pictureBoxCancel.Name = "pictureBoxCancel";
            this.pictureBoxCancel.Size = new System.Drawing.Size(101, 35);
            this.pictureBoxCancel.TabIndex = 0;
            this.pictureBoxCancel.TabStop = false;
            this.pictureBoxCancel.Click += pictureBoxCancel_Click;
            // 
            // fileLabelNew
            // 
            this.fileLabelNew.AutoSize = true;
            this.fileLabelNew.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelNew.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelNew.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelNew.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelNew.IsSelected = false;
            this.fileLabelNew.Location = new System.Drawing.Point(3, 48);
            this.fileLabelNew.Name = "fileLabelNew";
            this.fileLabelNew.Size = new System.Drawing.Size(118, 48);
            this.fileLabelNew.TabIndex = 1;
            this.fileLabelNew.Text = "New";
            this.fileLabelNew.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelNew.Click += fileLabelNew_Click;
            // 
            // fileLabelSave
            // 
            this.fileLabelSave.AutoSize = true;
            this.fileLabelSave.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelSave.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelSave.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelSave.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelSave.IsSelected = false;
            this.fileLabelSave.Location = new System.Drawing.Point(3, 144);
            this.fileLabelSave.Name = "fileLabelSave";
            this.fileLabelSave.Size = new System.Drawing.Size(118, 48);
            this.fileLabelSave.TabIndex = 3;
            this.fileLabelSave.Text = "Save";
            this.fileLabelSave.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelSave.Click += fileLabelSave_Click;
            // 
            // fileLabelSaveAs
            // 
            this.fileLabelSaveAs.AutoSize = true;
            this.fileLabelSaveAs.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelSaveAs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelSaveAs.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelSaveAs.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelSaveAs.IsSelected = false;
            this.fileLabelSaveAs.Location = new System.Drawing.Point(3, 192);
            this.fileLabelSaveAs.Name = "fileLabelSaveAs";
            this.fileLabelSaveAs.Size = new System.Drawing.Size(118, 48);
            this.fileLabelSaveAs.TabIndex = 4;
            this.fileLabelSaveAs.Text = "Save As";
            this.fileLabelSaveAs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelSaveAs.Click += fileLabelSaveAs_Click;
            // 
            // fileLabelImport
            // 
            this.fileLabelImport.AutoSize = true;
            this.fileLabelImport.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelImport.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelImport.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelImport.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelImport.IsSelected = false;
            this.fileLabelImport.Location = new System.Drawing.Point(3, 240);
            this.fileLabelImport.Name = "fileLabelImport";
            this.fileLabelImport.Size = new System.Drawing.Size(118, 48);
            this.fileLabelImport.TabIndex = 5;
            this.fileLabelImport.Text = "Import";
            this.fileLabelImport.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelImport.Click += fileLabelImport_Click;
            // 
            // fileLabelExport
            // 
            this.fileLabelExport.AutoSize = true;
            this.fileLabelExport.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelExport.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelExport.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelExport.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelExport.IsSelected = false;
            this.fileLabelExport.Location = new System.Drawing.Point(3, 288);
            this.fileLabelExport.Name = "fileLabelExport";
            this.fileLabelExport.Size = new System.Drawing.Size(118, 48);
            this.fileLabelExport.TabIndex = 6;
            this.fileLabelExport.Text = "Export";
            this.fileLabelExport.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelExport.Click += fileLabelExport_Click;
            // 
            // fileLabelPrint
            // 
            this.fileLabelPrint.AutoSize = true;
            this.fileLabelPrint.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelPrint.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelPrint.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelPrint.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelPrint.IsSelected = false;
            this.fileLabelPrint.Location = new System.Drawing.Point(3, 336);
            this.fileLabelPrint.Name = "fileLabelPrint";
            this.fileLabelPrint.Size = new System.Drawing.Size(118, 48);
            this.fileLabelPrint.TabIndex = 7;
            this.fileLabelPrint.Text = "Print";
            this.fileLabelPrint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelPrint.Click += fileLabelPrint_Click;
            // 
            // fileLabelSharing
            // 
            this.fileLabelSharing.AutoSize = true;
            this.fileLabelSharing.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelSharing.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelSharing.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelSharing.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelSharing.IsSelected = false;
            this.fileLabelSharing.Location = new System.Drawing.Point(3, 384);
            this.fileLabelSharing.Name = "fileLabelSharing";
            this.fileLabelSharing.Size = new System.Drawing.Size(118, 48);
            this.fileLabelSharing.TabIndex = 8;
            this.fileLabelSharing.Text = "Sharing...";
            this.fileLabelSharing.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelSharing.Click += fileLabelSharing_Click;
            // 
            // fileLabelClose
            // 
            this.fileLabelClose.AutoSize = true;
            this.fileLabelClose.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelClose.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelClose.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelClose.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelClose.IsSelected = false;
            this.fileLabelClose.Location = new System.Drawing.Point(3, 432);
            this.fileLabelClose.Name = "fileLabelClose";
            this.fileLabelClose.Size = new System.Drawing.Size(118, 51);
            this.fileLabelClose.TabIndex = 9;
            this.fileLabelClose.Text = "Close";
            this.fileLabelClose.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelClose.Click += fileLabelClose_Click;
            // 
            // fileLabelAccount
            // 
            this.fileLabelAccount.AutoSize = true;
            this.fileLabelAccount.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelAccount.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelAccount.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelAccount.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelAccount.IsSelected = false;
            this.fileLabelAccount.Location = new System.Drawing.Point(3, 499);
            this.fileLabelAccount.Name = "fileLabelAccount";
            this.fileLabelAccount.Size = new System.Drawing.Size(118, 48);
            this.fileLabelAccount.TabIndex = 10;
            this.fileLabelAccount.Text = "Account";
            this.fileLabelAccount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelAccount.Click += fileLabelAccount_Click;
            // 
            // fileLabelOptions
            // 
            this.fileLabelOptions.AutoSize = true;
            this.fileLabelOptions.BackColor = System.Drawing.Color.Transparent;
            this.fileLabelOptions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fileLabelOptions.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.fileLabelOptions.ForeColor = System.Drawing.SystemColors.Window;
            this.fileLabelOptions.IsSelected = false;
            this.fileLabelOptions.Location = new System.Drawing.Point(3, 547);
            this.fileLabelOptions.Name = "fileLabelOptions";
            this.fileLabelOptions.Size = new System.Drawing.Size(118, 48);
            this.fileLabelOptions.TabIndex = 11;
            this.fileLabelOptions.Text = "Options";
            this.fileLabelOptions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fileLabelOptions.Click += fileLabelOptions_Click;
            // 
            // panelFileMasterControl
            // 
            this.panelFileMasterControl.BackColor = System.Drawing.Color.Transparent;
            this.panelFileMasterControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelFileMasterControl.Location = new System.Drawing.Point(133, 3);
            this.panelFileMasterControl.Name = "panelFileMasterControl";
            this.panelFileMasterControl.Size = new System.Drawing.Size(1103, 775);
            this.panelFileMasterControl.TabIndex = 1;
            // 
            // FileMasterControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanelFileMasterControl);
            this.Name = "FileMasterControl";
            this.Size = new System.Drawing.Size(1239, 781);
            this.tableLayoutPanelFileMasterControl.ResumeLayout(false);
            this.panelFileMenu.ResumeLayout(false);
            this.tableLayoutPanelFileMenu.ResumeLayout(false);
            this.tableLayoutPanelFileMenu.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxCancel)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelFileMasterControl;
        private System.Windows.Forms.Panel panelFileMenu;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelFileMenu;
        private System.Windows.Forms.PictureBox pictureBoxCancel;
        private System.Windows.Forms.Panel panelFileMasterControl;
        private GalvaNo.FileLabel fileLabelOpen;
        private GalvaNo.FileLabel fileLabelNew;
        private GalvaNo.FileLabel fileLabelSave;
        private GalvaNo.FileLabel fileLabelSaveAs;
        private GalvaNo.FileLabel fileLabelImport;
        private GalvaNo.FileLabel fileLabelExport;
        private GalvaNo.FileLabel fileLabelPrint;
        private GalvaNo.FileLabel fileLabelSharing;
        private GalvaNo.FileLabel fileLabelClose;
        private GalvaNo.FileLabel fileLabelAccount;
        private GalvaNo.FileLabel fileLabelOptions;
        private System.Windows.Forms.Panel panelSeparator1;
    }
}
