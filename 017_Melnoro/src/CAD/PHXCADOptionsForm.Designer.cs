namespace Melnoro.CAD {
    partial class PHXCADOptionsForm {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PHXCADOptionsForm));
            this.okButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.macroPage = new System.Windows.Forms.TabPage();
            this.panel5 = new System.Windows.Forms.Panel();
            this.label5 = new System.Windows.Forms.Label();
            this.closeMacroButton = new System.Windows.Forms.Button();
            this.closeMacroTextBox = new System.Windows.Forms.TextBox();
            this.openMacroTextBox = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.openMacroButton = new System.Windows.Forms.Button();
            this.afterRunMacroButton = new System.Windows.Forms.Button();
            this.afterRunMacroTextBox = new System.Windows.Forms.TextBox();
            this.beforeRunMacroButton = new System.Windows.Forms.Button();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.beforeRunMacroTextBox = new System.Windows.Forms.TextBox();
            this.panel4 = new System.Windows.Forms.Panel();
            this.label4 = new System.Windows.Forms.Label();
            this.sessionPage = new System.Windows.Forms.TabPage();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.panel2 = new System.Windows.Forms.Panel();
            this.licImmediatelyButton = new System.Windows.Forms.RadioButton();
            this.licAfterNButton = new System.Windows.Forms.RadioButton();
            this.licUpDown = new System.Windows.Forms.NumericUpDown();
            this.licCloseButton = new System.Windows.Forms.RadioButton();
            this.licNeverButton = new System.Windows.Forms.RadioButton();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.restartNeverButton = new System.Windows.Forms.RadioButton();
            this.restartNButton = new System.Windows.Forms.RadioButton();
            this.restartEveryButton = new System.Windows.Forms.RadioButton();
            this.restartUpDown = new System.Windows.Forms.NumericUpDown();
            this.panel1 = new System.Windows.Forms.Panel();
            this.label2 = new System.Windows.Forms.Label();
            this.tabControl = new System.Windows.Forms.TabControl();
            this.remoteHostPage = new System.Windows.Forms.TabPage();
            this.panel6 = new System.Windows.Forms.Panel();
            this.remoteHostGroupBox = new System.Windows.Forms.GroupBox();
            this.remotePort = new System.Windows.Forms.NumericUpDown();
            this.label3 = new System.Windows.Forms.Label();
            this.remoteServer = new System.Windows.Forms.TextBox();
            this.serverLabel = new System.Windows.Forms.Label();
            this.useRemote = new System.Windows.Forms.CheckBox();
            this.panel3 = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.startUpPage = new System.Windows.Forms.TabPage();
            this.startupCmdLabel = new System.Windows.Forms.Label();
            this.startupCmd = new System.Windows.Forms.TextBox();
            this.panel7 = new System.Windows.Forms.Panel();
            this.label9 = new System.Windows.Forms.Label();
            this.visibleAtStartCheckBox = new System.Windows.Forms.CheckBox();
            this.filesPage = new System.Windows.Forms.TabPage();
            this.panel9 = new System.Windows.Forms.Panel();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.writeModeNone = new System.Windows.Forms.RadioButton();
            this.writeModeOverwrite = new System.Windows.Forms.RadioButton();
            this.writeModeAccumulate = new System.Windows.Forms.RadioButton();
            this.saveLocGroupBox = new System.Windows.Forms.GroupBox();
            this.fileModeUser = new System.Windows.Forms.RadioButton();
            this.browseButton = new System.Windows.Forms.Button();
            this.fileModeCAD = new System.Windows.Forms.RadioButton();
            this.userFolderTextBox = new System.Windows.Forms.TextBox();
            this.panel8 = new System.Windows.Forms.Panel();
            this.label10 = new System.Windows.Forms.Label();
            this.selectMacroFileDialog = new System.Windows.Forms.OpenFileDialog();
            this.folderBrowseDialog = new System.Windows.Forms.FolderBrowserDialog();
            this.helpButton = new System.Windows.Forms.Button();
            this.macroPage.SuspendLayout();
            this.panel5.SuspendLayout();
            this.sessionPage.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.panel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.licUpDown)).BeginInit();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.restartUpDown)).BeginInit();
            this.tabControl.SuspendLayout();
            this.remoteHostPage.SuspendLayout();
            this.panel6.SuspendLayout();
            this.remoteHostGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.remotePort)).BeginInit();
            this.startUpPage.SuspendLayout();
            this.filesPage.SuspendLayout();
            this.panel9.SuspendLayout();
            this.groupBox4.SuspendLayout();
            this.saveLocGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // okButton
            // 
            this.okButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.okButton.Location = new System.Drawing.Point(251, 314);
            this.okButton.Name = "okButton";
            this.okButton.Size = new System.Drawing.Size(75, 23);
            this.okButton.TabIndex = 1;
            this.okButton.Text = "OK";
            this.okButton.Click += new System.EventHandler(this.okButton_Click);
            // 
            // cancelButton
            // 
            this.cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(332, 314);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(75, 23);
            this.cancelButton.TabIndex = 2;
            this.cancelButton.Text = "Cancel";
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
            // 
            // macroPage
            // 
            this.macroPage.Controls.Add(this.panel5);
            this.macroPage.Controls.Add(this.panel4);
            this.macroPage.Controls.Add(this.label4);
            this.macroPage.Location = new System.Drawing.Point(4, 22);
            this.macroPage.Name = "macroPage";
            this.macroPage.Padding = new System.Windows.Forms.Padding(3);
            this.macroPage.Size = new System.Drawing.Size(467, 270);
            this.macroPage.TabIndex = 2;
            this.macroPage.Text = "Macros";
            this.macroPage.UseVisualStyleBackColor = true;
            // 
            // panel5
            // 
            this.panel5.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.panel5.Controls.Add(this.label5);
            this.panel5.Controls.Add(this.closeMacroButton);
            this.panel5.Controls.Add(this.closeMacroTextBox);
            this.panel5.Controls.Add(this.openMacroTextBox);
            this.panel5.Controls.Add(this.label8);
            this.panel5.Controls.Add(this.openMacroButton);
            this.panel5.Controls.Add(this.afterRunMacroButton);
            this.panel5.Controls.Add(this.afterRunMacroTextBox);
            this.panel5.Controls.Add(this.beforeRunMacroButton);
            this.panel5.Controls.Add(this.label6);
            this.panel5.Controls.Add(this.label7);
            this.panel5.Controls.Add(this.beforeRunMacroTextBox);
            this.panel5.Location = new System.Drawing.Point(126, 59);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(328, 160);
            this.panel5.TabIndex = 11;
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(9, 29);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(163, 17);
            this.label5.TabIndex = 8;
            this.label5.Text = "After a $CAD file is loaded:";
            this.label5.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // closeMacroButton
            // 
            this.closeMacroButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.closeMacroButton.AutoSize = true;
            this.closeMacroButton.Location = new System.Drawing.Point(262, 111);
            this.closeMacroButton.Name = "closeMacroButton";
            this.closeMacroButton.Size = new System.Drawing.Size(56, 23);
            this.closeMacroButton.TabIndex = 7;
            this.closeMacroButton.Text = "Select...";
            this.closeMacroButton.UseVisualStyleBackColor = true;
            this.closeMacroButton.Click += new System.EventHandler(this.closeMacroButton_Click);
            // 
            // closeMacroTextBox
            // 
            this.closeMacroTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.closeMacroTextBox.Location = new System.Drawing.Point(175, 113);
            this.closeMacroTextBox.Name = "closeMacroTextBox";
            this.closeMacroTextBox.Size = new System.Drawing.Size(82, 20);
            this.closeMacroTextBox.TabIndex = 6;
            // 
            // openMacroTextBox
            // 
            this.openMacroTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.openMacroTextBox.Location = new System.Drawing.Point(175, 26);
            this.openMacroTextBox.Name = "openMacroTextBox";
            this.openMacroTextBox.Size = new System.Drawing.Size(82, 20);
            this.openMacroTextBox.TabIndex = 0;
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(6, 116);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(166, 16);
            this.label8.TabIndex = 8;
            this.label8.Text = "Before closing a $CAD file:";
            this.label8.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // openMacroButton
            // 
            this.openMacroButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.openMacroButton.AutoSize = true;
            this.openMacroButton.Location = new System.Drawing.Point(262, 24);
            this.openMacroButton.Name = "openMacroButton";
            this.openMacroButton.Size = new System.Drawing.Size(56, 23);
            this.openMacroButton.TabIndex = 1;
            this.openMacroButton.Text = "Select...";
            this.openMacroButton.UseVisualStyleBackColor = true;
            this.openMacroButton.Click += new System.EventHandler(this.openMacroButton_Click);
            // 
            // afterRunMacroButton
            // 
            this.afterRunMacroButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.afterRunMacroButton.AutoSize = true;
            this.afterRunMacroButton.Location = new System.Drawing.Point(262, 82);
            this.afterRunMacroButton.Name = "afterRunMacroButton";
            this.afterRunMacroButton.Size = new System.Drawing.Size(56, 23);
            this.afterRunMacroButton.TabIndex = 5;
            this.afterRunMacroButton.Text = "Select...";
            this.afterRunMacroButton.UseVisualStyleBackColor = true;
            this.afterRunMacroButton.Click += new System.EventHandler(this.afterRunMacroButton_Click);
            // 
            // afterRunMacroTextBox
            // 
            this.afterRunMacroTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.afterRunMacroTextBox.Location = new System.Drawing.Point(175, 84);
            this.afterRunMacroTextBox.Name = "afterRunMacroTextBox";
            this.afterRunMacroTextBox.Size = new System.Drawing.Size(82, 20);
            this.afterRunMacroTextBox.TabIndex = 4;
            // 
            // beforeRunMacroButton
            // 
            this.beforeRunMacroButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.beforeRunMacroButton.AutoSize = true;
            this.beforeRunMacroButton.Location = new System.Drawing.Point(262, 53);
            this.beforeRunMacroButton.Name = "beforeRunMacroButton";
            this.beforeRunMacroButton.Size = new System.Drawing.Size(56, 23);
            this.beforeRunMacroButton.TabIndex = 3;
            this.beforeRunMacroButton.Text = "Select...";
            this.beforeRunMacroButton.UseVisualStyleBackColor = true;
            this.beforeRunMacroButton.Click += new System.EventHandler(this.beforeRunMacroButton_Click);
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(6, 58);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(166, 16);
            this.label6.TabIndex = 8;
            this.label6.Text = "Before regenerating geometry:";
            this.label6.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(6, 87);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(166, 16);
            this.label7.TabIndex = 8;
            this.label7.Text = "After regenerating geometry:";
            this.label7.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // beforeRunMacroTextBox
            // 
            this.beforeRunMacroTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.beforeRunMacroTextBox.Location = new System.Drawing.Point(175, 55);
            this.beforeRunMacroTextBox.Name = "beforeRunMacroTextBox";
            this.beforeRunMacroTextBox.Size = new System.Drawing.Size(82, 20);
            this.beforeRunMacroTextBox.TabIndex = 2;
            // 
            // panel4
            // 
            this.panel4.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.panel4.BackColor = System.Drawing.Color.LightGray;
            this.panel4.Location = new System.Drawing.Point(120, 0);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(3, 287);
            this.panel4.TabIndex = 5;
            // 
            // label4
            // 
            this.label4.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.label4.BackColor = System.Drawing.Color.White;
            this.label4.Location = new System.Drawing.Point(0, 0);
            this.label4.Margin = new System.Windows.Forms.Padding(0);
            this.label4.Name = "label4";
            this.label4.Padding = new System.Windows.Forms.Padding(10);
            this.label4.Size = new System.Drawing.Size(123, 287);
            this.label4.TabIndex = 4;
            this.label4.Text = "You can customize behavior of the plug-in by running macros from $CAD. This is us" +
    "eful to perform rule checking, custom calculations, data export from $CAD.";
            // 
            // sessionPage
            // 
            this.sessionPage.Controls.Add(this.groupBox2);
            this.sessionPage.Controls.Add(this.groupBox1);
            this.sessionPage.Controls.Add(this.panel1);
            this.sessionPage.Controls.Add(this.label2);
            this.sessionPage.Location = new System.Drawing.Point(4, 22);
            this.sessionPage.Name = "sessionPage";
            this.sessionPage.Padding = new System.Windows.Forms.Padding(3);
            this.sessionPage.Size = new System.Drawing.Size(467, 270);
            this.sessionPage.TabIndex = 1;
            this.sessionPage.Text = "Session";
            this.sessionPage.UseVisualStyleBackColor = true;
            // 
            // groupBox2
            // 
            this.groupBox2.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.groupBox2.Controls.Add(this.panel2);
            this.groupBox2.Controls.Add(this.licCloseButton);
            this.groupBox2.Controls.Add(this.licNeverButton);
            this.groupBox2.Location = new System.Drawing.Point(163, 23);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Padding = new System.Windows.Forms.Padding(10);
            this.groupBox2.Size = new System.Drawing.Size(261, 125);
            this.groupBox2.TabIndex = 5;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "License Usage";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.licImmediatelyButton);
            this.panel2.Controls.Add(this.licAfterNButton);
            this.panel2.Controls.Add(this.licUpDown);
            this.panel2.Location = new System.Drawing.Point(16, 69);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(200, 50);
            this.panel2.TabIndex = 2;
            // 
            // licImmediatelyButton
            // 
            this.licImmediatelyButton.AutoSize = true;
            this.licImmediatelyButton.Enabled = false;
            this.licImmediatelyButton.Location = new System.Drawing.Point(18, 3);
            this.licImmediatelyButton.Name = "licImmediatelyButton";
            this.licImmediatelyButton.Size = new System.Drawing.Size(80, 17);
            this.licImmediatelyButton.TabIndex = 0;
            this.licImmediatelyButton.Text = "Immediately";
            this.licImmediatelyButton.UseVisualStyleBackColor = true;
            this.licImmediatelyButton.CheckedChanged += new System.EventHandler(this.licImmediatelyButton_CheckedChanged);
            // 
            // licAfterNButton
            // 
            this.licAfterNButton.AutoSize = true;
            this.licAfterNButton.Enabled = false;
            this.licAfterNButton.Location = new System.Drawing.Point(18, 26);
            this.licAfterNButton.Name = "licAfterNButton";
            this.licAfterNButton.Size = new System.Drawing.Size(100, 17);
            this.licAfterNButton.TabIndex = 1;
            this.licAfterNButton.Text = "After N minutes:";
            this.licAfterNButton.UseVisualStyleBackColor = true;
            this.licAfterNButton.CheckedChanged += new System.EventHandler(this.licAfterNButton_CheckedChanged);
            // 
            // licUpDown
            // 
            this.licUpDown.Enabled = false;
            this.licUpDown.Location = new System.Drawing.Point(124, 26);
            this.licUpDown.Name = "licUpDown";
            this.licUpDown.Size = new System.Drawing.Size(51, 20);
            this.licUpDown.TabIndex = 2;
            this.licUpDown.Value = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this.licUpDown.ValueChanged += new System.EventHandler(this.licUpDown_ValueChanged);
            // 
            // licCloseButton
            // 
            this.licCloseButton.AutoSize = true;
            this.licCloseButton.Location = new System.Drawing.Point(13, 49);
            this.licCloseButton.Name = "licCloseButton";
            this.licCloseButton.Size = new System.Drawing.Size(178, 17);
            this.licCloseButton.TabIndex = 1;
            this.licCloseButton.Text = "Close $CAD when it is not in use";
            this.licCloseButton.UseVisualStyleBackColor = true;
            this.licCloseButton.CheckedChanged += new System.EventHandler(this.licCloseButton_CheckedChanged);
            // 
            // licNeverButton
            // 
            this.licNeverButton.AutoSize = true;
            this.licNeverButton.Checked = true;
            this.licNeverButton.Location = new System.Drawing.Point(13, 26);
            this.licNeverButton.Name = "licNeverButton";
            this.licNeverButton.Size = new System.Drawing.Size(222, 17);
            this.licNeverButton.TabIndex = 0;
            this.licNeverButton.TabStop = true;
            this.licNeverButton.Text = "Keep $CAD open after it has been started";
            this.licNeverButton.UseVisualStyleBackColor = true;
            this.licNeverButton.CheckedChanged += new System.EventHandler(this.licNeverButton_CheckedChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.groupBox1.Controls.Add(this.restartNeverButton);
            this.groupBox1.Controls.Add(this.restartNButton);
            this.groupBox1.Controls.Add(this.restartEveryButton);
            this.groupBox1.Controls.Add(this.restartUpDown);
            this.groupBox1.Location = new System.Drawing.Point(163, 154);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Padding = new System.Windows.Forms.Padding(10);
            this.groupBox1.Size = new System.Drawing.Size(261, 103);
            this.groupBox1.TabIndex = 5;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Restart";
            // 
            // restartNeverButton
            // 
            this.restartNeverButton.AutoSize = true;
            this.restartNeverButton.Checked = true;
            this.restartNeverButton.Location = new System.Drawing.Point(13, 26);
            this.restartNeverButton.Name = "restartNeverButton";
            this.restartNeverButton.Size = new System.Drawing.Size(152, 17);
            this.restartNeverButton.TabIndex = 3;
            this.restartNeverButton.TabStop = true;
            this.restartNeverButton.Text = "Use a single $CAD session";
            this.restartNeverButton.UseVisualStyleBackColor = true;
            this.restartNeverButton.CheckedChanged += new System.EventHandler(this.restartNeverButton_CheckedChanged);
            // 
            // restartNButton
            // 
            this.restartNButton.AutoSize = true;
            this.restartNButton.Location = new System.Drawing.Point(13, 72);
            this.restartNButton.Name = "restartNButton";
            this.restartNButton.Size = new System.Drawing.Size(120, 17);
            this.restartNButton.TabIndex = 3;
            this.restartNButton.Text = "Restart after N runs:";
            this.restartNButton.UseVisualStyleBackColor = true;
            this.restartNButton.CheckedChanged += new System.EventHandler(this.restartNButton_CheckedChanged);
            // 
            // restartEveryButton
            // 
            this.restartEveryButton.AutoSize = true;
            this.restartEveryButton.Location = new System.Drawing.Point(13, 49);
            this.restartEveryButton.Name = "restartEveryButton";
            this.restartEveryButton.Size = new System.Drawing.Size(130, 17);
            this.restartEveryButton.TabIndex = 3;
            this.restartEveryButton.Text = "Restart after every run";
            this.restartEveryButton.UseVisualStyleBackColor = true;
            this.restartEveryButton.CheckedChanged += new System.EventHandler(this.restartEveryButton_CheckedChanged);
            // 
            // restartUpDown
            // 
            this.restartUpDown.Enabled = false;
            this.restartUpDown.Location = new System.Drawing.Point(139, 72);
            this.restartUpDown.Minimum = new decimal(new int[] {
            2,
            0,
            0,
            0});
            this.restartUpDown.Name = "restartUpDown";
            this.restartUpDown.Size = new System.Drawing.Size(52, 20);
            this.restartUpDown.TabIndex = 3;
            this.restartUpDown.Value = new decimal(new int[] {
            50,
            0,
            0,
            0});
            this.restartUpDown.ValueChanged += new System.EventHandler(this.restartUpDown_ValueChanged);
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.panel1.BackColor = System.Drawing.Color.LightGray;
            this.panel1.Location = new System.Drawing.Point(120, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(3, 283);
            this.panel1.TabIndex = 3;
            // 
            // label2
            // 
            this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.label2.BackColor = System.Drawing.Color.White;
            this.label2.Location = new System.Drawing.Point(0, 0);
            this.label2.Margin = new System.Windows.Forms.Padding(0);
            this.label2.Name = "label2";
            this.label2.Padding = new System.Windows.Forms.Padding(10);
            this.label2.Size = new System.Drawing.Size(124, 284);
            this.label2.TabIndex = 0;
            this.label2.Text = resources.GetString("label2.Text");
            // 
            // tabControl
            // 
            this.tabControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl.Controls.Add(this.sessionPage);
            this.tabControl.Controls.Add(this.macroPage);
            this.tabControl.Controls.Add(this.remoteHostPage);
            this.tabControl.Controls.Add(this.startUpPage);
            this.tabControl.Controls.Add(this.filesPage);
            this.tabControl.Location = new System.Drawing.Point(12, 12);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new System.Drawing.Size(475, 296);
            this.tabControl.TabIndex = 0;
            // 
            // remoteHostPage
            // 
            this.remoteHostPage.Controls.Add(this.panel6);
            this.remoteHostPage.Controls.Add(this.panel3);
            this.remoteHostPage.Controls.Add(this.label1);
            this.remoteHostPage.Location = new System.Drawing.Point(4, 22);
            this.remoteHostPage.Name = "remoteHostPage";
            this.remoteHostPage.Padding = new System.Windows.Forms.Padding(3);
            this.remoteHostPage.Size = new System.Drawing.Size(467, 270);
            this.remoteHostPage.TabIndex = 3;
            this.remoteHostPage.Text = "Remote Host";
            this.remoteHostPage.UseVisualStyleBackColor = true;
            // 
            // panel6
            // 
            this.panel6.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.panel6.Controls.Add(this.remoteHostGroupBox);
            this.panel6.Controls.Add(this.useRemote);
            this.panel6.Location = new System.Drawing.Point(166, 27);
            this.panel6.Name = "panel6";
            this.panel6.Size = new System.Drawing.Size(254, 228);
            this.panel6.TabIndex = 12;
            // 
            // remoteHostGroupBox
            // 
            this.remoteHostGroupBox.Controls.Add(this.remotePort);
            this.remoteHostGroupBox.Controls.Add(this.label3);
            this.remoteHostGroupBox.Controls.Add(this.remoteServer);
            this.remoteHostGroupBox.Controls.Add(this.serverLabel);
            this.remoteHostGroupBox.Location = new System.Drawing.Point(26, 80);
            this.remoteHostGroupBox.Name = "remoteHostGroupBox";
            this.remoteHostGroupBox.Padding = new System.Windows.Forms.Padding(10);
            this.remoteHostGroupBox.Size = new System.Drawing.Size(200, 100);
            this.remoteHostGroupBox.TabIndex = 12;
            this.remoteHostGroupBox.TabStop = false;
            this.remoteHostGroupBox.Text = "Remote Host";
            // 
            // remotePort
            // 
            this.remotePort.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.remotePort.Location = new System.Drawing.Point(70, 56);
            this.remotePort.Maximum = new decimal(new int[] {
            65535,
            0,
            0,
            0});
            this.remotePort.Name = "remotePort";
            this.remotePort.Size = new System.Drawing.Size(54, 20);
            this.remotePort.TabIndex = 9;
            this.remotePort.Value = new decimal(new int[] {
            5814,
            0,
            0,
            0});
            // 
            // label3
            // 
            this.label3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(35, 58);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(29, 13);
            this.label3.TabIndex = 10;
            this.label3.Text = "Port:";
            // 
            // remoteServer
            // 
            this.remoteServer.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.remoteServer.Location = new System.Drawing.Point(70, 31);
            this.remoteServer.Margin = new System.Windows.Forms.Padding(2);
            this.remoteServer.Name = "remoteServer";
            this.remoteServer.Size = new System.Drawing.Size(106, 20);
            this.remoteServer.TabIndex = 7;
            this.remoteServer.Text = "localhost";
            // 
            // serverLabel
            // 
            this.serverLabel.AutoSize = true;
            this.serverLabel.Location = new System.Drawing.Point(24, 34);
            this.serverLabel.Name = "serverLabel";
            this.serverLabel.Size = new System.Drawing.Size(41, 13);
            this.serverLabel.TabIndex = 8;
            this.serverLabel.Text = "Server:";
            this.serverLabel.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // useRemote
            // 
            this.useRemote.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.useRemote.AutoSize = true;
            this.useRemote.Location = new System.Drawing.Point(60, 41);
            this.useRemote.Name = "useRemote";
            this.useRemote.Size = new System.Drawing.Size(138, 17);
            this.useRemote.TabIndex = 11;
            this.useRemote.Text = "Enable Remote Hosting";
            this.useRemote.UseVisualStyleBackColor = true;
            this.useRemote.CheckedChanged += new System.EventHandler(this.useRemote_CheckedChanged);
            // 
            // panel3
            // 
            this.panel3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.panel3.BackColor = System.Drawing.Color.LightGray;
            this.panel3.Location = new System.Drawing.Point(120, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(3, 274);
            this.panel3.TabIndex = 5;
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.label1.BackColor = System.Drawing.Color.White;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Margin = new System.Windows.Forms.Padding(0);
            this.label1.Name = "label1";
            this.label1.Padding = new System.Windows.Forms.Padding(10);
            this.label1.Size = new System.Drawing.Size(123, 274);
            this.label1.TabIndex = 4;
            this.label1.Text = "If $CAD is not installed on your local computer, you may access it on a remote ho" +
    "st. To do so, you will also need to be running the remote host server on the re" +
    "mote computer.";
            // 
            // startUpPage
            // 
            this.startUpPage.Controls.Add(this.startupCmdLabel);
            this.startUpPage.Controls.Add(this.startupCmd);
            this.startUpPage.Controls.Add(this.panel7);
            this.startUpPage.Controls.Add(this.label9);
            this.startUpPage.Controls.Add(this.visibleAtStartCheckBox);
            this.startUpPage.Location = new System.Drawing.Point(4, 22);
            this.startUpPage.Name = "startUpPage";
            this.startUpPage.Padding = new System.Windows.Forms.Padding(3);
            this.startUpPage.Size = new System.Drawing.Size(467, 270);
            this.startUpPage.TabIndex = 4;
            this.startUpPage.Text = "Start Up";
            this.startUpPage.UseVisualStyleBackColor = true;
            // 
            // startupCmdLabel
            // 
            this.startupCmdLabel.AutoSize = true;
            this.startupCmdLabel.Location = new System.Drawing.Point(190, 89);
            this.startupCmdLabel.Name = "startupCmdLabel";
            this.startupCmdLabel.Size = new System.Drawing.Size(94, 13);
            this.startupCmdLabel.TabIndex = 9;
            this.startupCmdLabel.Text = "Startup Command:";
            // 
            // startupCmd
            // 
            this.startupCmd.Location = new System.Drawing.Point(291, 86);
            this.startupCmd.Name = "startupCmd";
            this.startupCmd.Size = new System.Drawing.Size(100, 20);
            this.startupCmd.TabIndex = 8;
            // 
            // panel7
            // 
            this.panel7.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.panel7.BackColor = System.Drawing.Color.LightGray;
            this.panel7.Location = new System.Drawing.Point(120, -2);
            this.panel7.Name = "panel7";
            this.panel7.Size = new System.Drawing.Size(3, 274);
            this.panel7.TabIndex = 7;
            // 
            // label9
            // 
            this.label9.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.label9.BackColor = System.Drawing.Color.White;
            this.label9.Location = new System.Drawing.Point(0, -2);
            this.label9.Margin = new System.Windows.Forms.Padding(0);
            this.label9.Name = "label9";
            this.label9.Padding = new System.Windows.Forms.Padding(10);
            this.label9.Size = new System.Drawing.Size(123, 274);
            this.label9.TabIndex = 6;
            this.label9.Text = "You can customize the startup behavior of $CAD. These settings will go into effe" +
    "ct the next time $CAD is started.";
            // 
            // visibleAtStartCheckBox
            // 
            this.visibleAtStartCheckBox.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.visibleAtStartCheckBox.AutoSize = true;
            this.visibleAtStartCheckBox.Location = new System.Drawing.Point(193, 122);
            this.visibleAtStartCheckBox.Name = "visibleAtStartCheckBox";
            this.visibleAtStartCheckBox.Size = new System.Drawing.Size(166, 17);
            this.visibleAtStartCheckBox.TabIndex = 0;
            this.visibleAtStartCheckBox.Text = "Show $CAD when it is started";
            this.visibleAtStartCheckBox.UseVisualStyleBackColor = true;
            // 
            // filesPage
            // 
            this.filesPage.Controls.Add(this.panel9);
            this.filesPage.Controls.Add(this.panel8);
            this.filesPage.Controls.Add(this.label10);
            this.filesPage.Location = new System.Drawing.Point(4, 22);
            this.filesPage.Name = "filesPage";
            this.filesPage.Padding = new System.Windows.Forms.Padding(3);
            this.filesPage.Size = new System.Drawing.Size(467, 270);
            this.filesPage.TabIndex = 5;
            this.filesPage.Text = "Files";
            this.filesPage.UseVisualStyleBackColor = true;
            // 
            // panel9
            // 
            this.panel9.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.panel9.Controls.Add(this.groupBox4);
            this.panel9.Controls.Add(this.saveLocGroupBox);
            this.panel9.Location = new System.Drawing.Point(129, -3);
            this.panel9.Name = "panel9";
            this.panel9.Size = new System.Drawing.Size(332, 277);
            this.panel9.TabIndex = 21;
            // 
            // groupBox4
            // 
            this.groupBox4.Controls.Add(this.writeModeNone);
            this.groupBox4.Controls.Add(this.writeModeOverwrite);
            this.groupBox4.Controls.Add(this.writeModeAccumulate);
            this.groupBox4.Location = new System.Drawing.Point(8, 25);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size(317, 104);
            this.groupBox4.TabIndex = 0;
            this.groupBox4.TabStop = false;
            this.groupBox4.Text = "Files";
            // 
            // writeModeNone
            // 
            this.writeModeNone.AutoSize = true;
            this.writeModeNone.Location = new System.Drawing.Point(20, 24);
            this.writeModeNone.Name = "writeModeNone";
            this.writeModeNone.Size = new System.Drawing.Size(104, 17);
            this.writeModeNone.TabIndex = 0;
            this.writeModeNone.TabStop = true;
            this.writeModeNone.Text = "Do not save files";
            this.writeModeNone.UseVisualStyleBackColor = true;
            this.writeModeNone.CheckedChanged += new System.EventHandler(this.fileModeNone_CheckedChanged);
            // 
            // writeModeOverwrite
            // 
            this.writeModeOverwrite.AutoSize = true;
            this.writeModeOverwrite.Location = new System.Drawing.Point(20, 47);
            this.writeModeOverwrite.Name = "writeModeOverwrite";
            this.writeModeOverwrite.Size = new System.Drawing.Size(287, 17);
            this.writeModeOverwrite.TabIndex = 1;
            this.writeModeOverwrite.TabStop = true;
            this.writeModeOverwrite.Text = "Overwrite files (Don\'t use with local parallelization mode)";
            this.writeModeOverwrite.UseVisualStyleBackColor = true;
            // 
            // writeModeAccumulate
            // 
            this.writeModeAccumulate.AutoSize = true;
            this.writeModeAccumulate.Location = new System.Drawing.Point(20, 70);
            this.writeModeAccumulate.Name = "writeModeAccumulate";
            this.writeModeAccumulate.Size = new System.Drawing.Size(102, 17);
            this.writeModeAccumulate.TabIndex = 2;
            this.writeModeAccumulate.TabStop = true;
            this.writeModeAccumulate.Text = "Accumulate files";
            this.writeModeAccumulate.UseVisualStyleBackColor = true;
            // 
            // saveLocGroupBox
            // 
            this.saveLocGroupBox.Controls.Add(this.fileModeUser);
            this.saveLocGroupBox.Controls.Add(this.browseButton);
            this.saveLocGroupBox.Controls.Add(this.fileModeCAD);
            this.saveLocGroupBox.Controls.Add(this.userFolderTextBox);
            this.saveLocGroupBox.Location = new System.Drawing.Point(8, 135);
            this.saveLocGroupBox.Name = "saveLocGroupBox";
            this.saveLocGroupBox.Size = new System.Drawing.Size(317, 108);
            this.saveLocGroupBox.TabIndex = 1;
            this.saveLocGroupBox.TabStop = false;
            this.saveLocGroupBox.Text = "Where should files be saved?";
            // 
            // fileModeUser
            // 
            this.fileModeUser.AutoSize = true;
            this.fileModeUser.Location = new System.Drawing.Point(24, 51);
            this.fileModeUser.Name = "fileModeUser";
            this.fileModeUser.Size = new System.Drawing.Size(189, 17);
            this.fileModeUser.TabIndex = 1;
            this.fileModeUser.TabStop = true;
            this.fileModeUser.Text = "Save files to a user specified folder";
            this.fileModeUser.UseVisualStyleBackColor = true;
            this.fileModeUser.CheckedChanged += new System.EventHandler(this.fileModeUser_CheckedChanged);
            // 
            // browseButton
            // 
            this.browseButton.Location = new System.Drawing.Point(249, 71);
            this.browseButton.Name = "browseButton";
            this.browseButton.Size = new System.Drawing.Size(30, 23);
            this.browseButton.TabIndex = 3;
            this.browseButton.Text = "...";
            this.browseButton.UseVisualStyleBackColor = true;
            this.browseButton.Click += new System.EventHandler(this.browseButton_Click);
            // 
            // fileModeCAD
            // 
            this.fileModeCAD.AutoSize = true;
            this.fileModeCAD.Location = new System.Drawing.Point(24, 28);
            this.fileModeCAD.Name = "fileModeCAD";
            this.fileModeCAD.Size = new System.Drawing.Size(171, 17);
            this.fileModeCAD.TabIndex = 0;
            this.fileModeCAD.TabStop = true;
            this.fileModeCAD.Text = "Save files to the CAD file folder";
            this.fileModeCAD.UseVisualStyleBackColor = true;
            // 
            // userFolderTextBox
            // 
            this.userFolderTextBox.Location = new System.Drawing.Point(24, 73);
            this.userFolderTextBox.Name = "userFolderTextBox";
            this.userFolderTextBox.Size = new System.Drawing.Size(219, 20);
            this.userFolderTextBox.TabIndex = 2;
            // 
            // panel8
            // 
            this.panel8.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.panel8.BackColor = System.Drawing.Color.LightGray;
            this.panel8.Location = new System.Drawing.Point(120, -2);
            this.panel8.Name = "panel8";
            this.panel8.Size = new System.Drawing.Size(3, 274);
            this.panel8.TabIndex = 9;
            // 
            // label10
            // 
            this.label10.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.label10.BackColor = System.Drawing.Color.White;
            this.label10.Location = new System.Drawing.Point(0, -2);
            this.label10.Margin = new System.Windows.Forms.Padding(0);
            this.label10.Name = "label10";
            this.label10.Padding = new System.Windows.Forms.Padding(10);
            this.label10.Size = new System.Drawing.Size(123, 274);
            this.label10.TabIndex = 8;
            this.label10.Text = resources.GetString("label10.Text");
            // 
            // selectMacroFileDialog
            // 
            this.selectMacroFileDialog.Filter = "All Files (*.*)|*.*";
            // 
            // helpButton
            // 
            this.helpButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.helpButton.Location = new System.Drawing.Point(412, 314);
            this.helpButton.Margin = new System.Windows.Forms.Padding(2);
            this.helpButton.Name = "helpButton";
            this.helpButton.Size = new System.Drawing.Size(75, 23);
            this.helpButton.TabIndex = 3;
            this.helpButton.Text = "Help...";
            this.helpButton.UseVisualStyleBackColor = true;
            this.helpButton.Click += new System.EventHandler(this.helpButton_Click);
            // 
            // PHXCADOptionsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(499, 359);
            this.Controls.Add(this.helpButton);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.tabControl);
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(507, 393);
            this.Name = "PHXCADOptionsForm";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.Text = "$CAD Plug-In Options";
            this.Load += new System.EventHandler(this.PHXCADOptionsForm_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PHXCADOptionsForm_FormClosing);
            this.macroPage.ResumeLayout(false);
            this.panel5.ResumeLayout(false);
            this.panel5.PerformLayout();
            this.sessionPage.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.licUpDown)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.restartUpDown)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.remoteHostPage.ResumeLayout(false);
            this.panel6.ResumeLayout(false);
            this.panel6.PerformLayout();
            this.remoteHostGroupBox.ResumeLayout(false);
            this.remoteHostGroupBox.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.remotePort)).EndInit();
            this.startUpPage.ResumeLayout(false);
            this.startUpPage.PerformLayout();
            this.filesPage.ResumeLayout(false);
            this.panel9.ResumeLayout(false);
            this.groupBox4.ResumeLayout(false);
            this.groupBox4.PerformLayout();
            this.saveLocGroupBox.ResumeLayout(false);
            this.saveLocGroupBox.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Button cancelButton;
        private System.Windows.Forms.TabPage macroPage;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Button closeMacroButton;
        private System.Windows.Forms.TextBox closeMacroTextBox;
        private System.Windows.Forms.TextBox openMacroTextBox;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Button openMacroButton;
        private System.Windows.Forms.Button afterRunMacroButton;
        private System.Windows.Forms.TextBox afterRunMacroTextBox;
        private System.Windows.Forms.Button beforeRunMacroButton;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.TextBox beforeRunMacroTextBox;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TabPage sessionPage;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.RadioButton licAfterNButton;
        private System.Windows.Forms.RadioButton licImmediatelyButton;
        private System.Windows.Forms.RadioButton licCloseButton;
        private System.Windows.Forms.RadioButton licNeverButton;
        private System.Windows.Forms.NumericUpDown licUpDown;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton restartNeverButton;
        private System.Windows.Forms.RadioButton restartNButton;
        private System.Windows.Forms.RadioButton restartEveryButton;
        private System.Windows.Forms.NumericUpDown restartUpDown;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TabControl tabControl;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.OpenFileDialog selectMacroFileDialog;
        private System.Windows.Forms.TabPage remoteHostPage;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.CheckBox useRemote;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.NumericUpDown remotePort;
        private System.Windows.Forms.Label serverLabel;
        private System.Windows.Forms.TextBox remoteServer;
        private System.Windows.Forms.Panel panel6;
        private System.Windows.Forms.GroupBox remoteHostGroupBox;
        private System.Windows.Forms.TabPage startUpPage;
        private System.Windows.Forms.Panel panel7;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.CheckBox visibleAtStartCheckBox;
        private System.Windows.Forms.TabPage filesPage;
        private System.Windows.Forms.Panel panel8;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.RadioButton writeModeAccumulate;
        private System.Windows.Forms.RadioButton writeModeOverwrite;
        private System.Windows.Forms.Button browseButton;
        private System.Windows.Forms.TextBox userFolderTextBox;
        private System.Windows.Forms.GroupBox saveLocGroupBox;
        private System.Windows.Forms.RadioButton writeModeNone;
        private System.Windows.Forms.RadioButton fileModeUser;
        private System.Windows.Forms.RadioButton fileModeCAD;
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.FolderBrowserDialog folderBrowseDialog;
        private System.Windows.Forms.Panel panel9;
        private System.Windows.Forms.Button helpButton;
        private System.Windows.Forms.TextBox startupCmd;
        private System.Windows.Forms.Label startupCmdLabel;
    }
}
