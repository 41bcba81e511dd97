namespace TurnOffRiskInputs
{
    partial class TurnOffRiskInputsForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TurnOffRiskInputsForm));
            this.buttonCancel = new System.Windows.Forms.Button();
            this.buttonOK = new System.Windows.Forms.Button();
            this.groupBoxLevel = new System.Windows.Forms.GroupBox();
            this.radioButtonCostObject = new System.Windows.Forms.RadioButton();
            this.radioButtonCostObjects = new System.Windows.Forms.RadioButton();
            this.radioButtonProject = new System.Windows.Forms.RadioButton();
            this.groupBoxLevel.SuspendLayout();
            this.SuspendLayout();
            // 
            // buttonCancel
            // 
            this.buttonCancel.Location = new System.Drawing.Point(299, 158);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 17;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // buttonOK
            // 
            this.buttonOK.Location = new System.Drawing.Point(218, 158);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 16;
            this.buttonOK.Text = "OK";
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // groupBoxLevel
            // 
            this.groupBoxLevel.Controls.Add(this.radioButtonCostObject);
            this.groupBoxLevel.Controls.Add(this.radioButtonCostObjects);
            this.groupBoxLevel.Controls.Add(this.radioButtonProject);
            this.groupBoxLevel.Location = new System.Drawing.Point(25, 27);
            this.groupBoxLevel.Name = "groupBoxLevel";
            this.groupBoxLevel.Size = new System.Drawing.Size(349, 114);
            this.groupBoxLevel.TabIndex = 18;
            this.groupBoxLevel.TabStop = false;
            this.groupBoxLevel.Text = "Level Selection";
            // 
            // radioButtonCostObject
            // 
            this.radioButtonCostObject.AutoSize = true;
            this.radioButtonCostObject.Location = new System.Drawing.Point(21, 73);
            this.radioButtonCostObject.Name = "radioButtonCostObject";
            this.radioButtonCostObject.Size = new System.Drawing.Size(144, 17);
            this.radioButtonCostObject.TabIndex = 2;
            this.radioButtonCostObject.TabStop = true;
            this.radioButtonCostObject.Text = "Selected cost object only";
            this.radioButtonCostObject.UseVisualStyleBackColor = true;
            // 
            // radioButtonCostObjects
            // 
            this.radioButtonCostObjects.AutoSize = true;
            this.radioButtonCostObjects.Location = new System.Drawing.Point(21, 50);
            this.radioButtonCostObjects.Name = "radioButtonCostObjects";
            this.radioButtonCostObjects.Size = new System.Drawing.Size(220, 17);
            this.radioButtonCostObjects.TabIndex = 1;
            this.radioButtonCostObjects.TabStop = true;
            this.radioButtonCostObjects.Text = "Selected cost object and its descendants";
            this.radioButtonCostObjects.UseVisualStyleBackColor = true;
            // 
            // radioButtonProject
            // 
            this.radioButtonProject.AutoSize = true;
            this.radioButtonProject.Location = new System.Drawing.Point(21, 26);
            this.radioButtonProject.Name = "radioButtonProject";
            this.radioButtonProject.Size = new System.Drawing.Size(58, 17);
            this.radioButtonProject.TabIndex = 0;
            this.radioButtonProject.TabStop = true;
            this.radioButtonProject.Text = "Project";
            this.radioButtonProject.UseVisualStyleBackColor = true;
            // 
            // TurnOffRiskInputsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(392, 196);
            this.Controls.Add(this.groupBoxLevel);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "TurnOffRiskInputsForm";
            this.Text = "Turn Off Uncertainty Inputs";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.TurnOffRiskInputsForm_FormClosing);
            this.groupBoxLevel.ResumeLayout(false);
            this.groupBoxLevel.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.GroupBox groupBoxLevel;
        private System.Windows.Forms.RadioButton radioButtonCostObject;
        private System.Windows.Forms.RadioButton radioButtonCostObjects;
        private System.Windows.Forms.RadioButton radioButtonProject;
    }
}
