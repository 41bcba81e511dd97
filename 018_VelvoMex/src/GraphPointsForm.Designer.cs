namespace VelvoMex
{
   partial class GraphPointsForm
   {
      private System.ComponentModel.IContainer components = null;

      private System.Windows.Forms.Button buttonCancel;
      private System.Windows.Forms.GroupBox groupBoxTrendline;
      private System.Windows.Forms.Button buttonClearPoints;
      private System.Windows.Forms.Button buttonGraphPoint;
      private System.Windows.Forms.TextBox textBoxCalculatedY;
      private System.Windows.Forms.Label labelCalculatedY;
      private System.Windows.Forms.Button buttonSolve;
      private System.Windows.Forms.TextBox textBoxDefineX;
      private System.Windows.Forms.Label labelDefineX;
      private System.Windows.Forms.TextBox textBoxR2;
      private System.Windows.Forms.TextBox textBoxY;
      private System.Windows.Forms.Label labelR2;
      private System.Windows.Forms.Label labelY;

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
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GraphPointsForm));
         this.buttonCancel = new System.Windows.Forms.Button();
         this.groupBoxTrendline = new System.Windows.Forms.GroupBox();
         this.buttonClearPoints = new System.Windows.Forms.Button();
         this.buttonGraphPoint = new System.Windows.Forms.Button();
         this.textBoxCalculatedY = new System.Windows.Forms.TextBox();
         this.labelCalculatedY = new System.Windows.Forms.Label();
         this.buttonSolve = new System.Windows.Forms.Button();
         this.textBoxDefineX = new System.Windows.Forms.TextBox();
         this.labelDefineX = new System.Windows.Forms.Label();
         this.textBoxR2 = new System.Windows.Forms.TextBox();
         this.textBoxY = new System.Windows.Forms.TextBox();
         this.labelR2 = new System.Windows.Forms.Label();
         this.labelY = new System.Windows.Forms.Label();
         this.groupBoxTrendline.SuspendLayout();
         this.SuspendLayout();
         // 
         // buttonCancel
         // 
         this.buttonCancel.Location = new System.Drawing.Point(352, 246);
         this.buttonCancel.Name = "buttonCancel";
         this.buttonCancel.Size = new System.Drawing.Size(75, 23);
         this.buttonCancel.TabIndex = 17;
         this.buttonCancel.Text = "Cancel";
         this.buttonCancel.UseVisualStyleBackColor = true;
         this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
         // 
         // groupBoxTrendline
         // 
         this.groupBoxTrendline.Controls.Add(this.buttonClearPoints);
         this.groupBoxTrendline.Controls.Add(this.buttonGraphPoint);
         this.groupBoxTrendline.Controls.Add(this.textBoxCalculatedY);
         this.groupBoxTrendline.Controls.Add(this.labelCalculatedY);
         this.groupBoxTrendline.Controls.Add(this.buttonSolve);
         this.groupBoxTrendline.Controls.Add(this.textBoxDefineX);
         this.groupBoxTrendline.Controls.Add(this.labelDefineX);
         this.groupBoxTrendline.Location = new System.Drawing.Point(33, 92);
         this.groupBoxTrendline.Name = "groupBoxTrendline";
         this.groupBoxTrendline.Size = new System.Drawing.Size(394, 136);
         this.groupBoxTrendline.TabIndex = 16;
         this.groupBoxTrendline.TabStop = false;
         // 
         // buttonClearPoints
         // 
         this.buttonClearPoints.Enabled = false;
         this.buttonClearPoints.Location = new System.Drawing.Point(304, 74);
         this.buttonClearPoints.Name = "buttonClearPoints";
         this.buttonClearPoints.Size = new System.Drawing.Size(75, 23);
         this.buttonClearPoints.TabIndex = 10;
         this.buttonClearPoints.Text = "Clear Points";
         this.buttonClearPoints.UseVisualStyleBackColor = true;
         this.buttonClearPoints.Click += new System.EventHandler(this.buttonClearPoints_Click);
         // 
         // buttonGraphPoint
         // 
         this.buttonGraphPoint.Enabled = false;
         this.buttonGraphPoint.Location = new System.Drawing.Point(217, 74);
         this.buttonGraphPoint.Name = "buttonGraphPoint";
         this.buttonGraphPoint.Size = new System.Drawing.Size(75, 23);
         this.buttonGraphPoint.TabIndex = 9;
         this.buttonGraphPoint.Text = "Graph Point";
         this.buttonGraphPoint.UseVisualStyleBackColor = true;
         this.buttonGraphPoint.Click += new System.EventHandler(this.buttonGraphPoint_Click);
         // 
         // textBoxCalculatedY
         // 
         this.textBoxCalculatedY.Location = new System.Drawing.Point(81, 75);
         this.textBoxCalculatedY.Name = "textBoxCalculatedY";
         this.textBoxCalculatedY.ReadOnly = true;
         this.textBoxCalculatedY.Size = new System.Drawing.Size(130, 20);
         this.textBoxCalculatedY.TabIndex = 8;
         this.textBoxCalculatedY.TextChanged += new System.EventHandler(this.textBoxCalculatedY_TextChanged);
         // 
         // labelCalculatedY
         // 
         this.labelCalculatedY.AutoSize = true;
         this.labelCalculatedY.Location = new System.Drawing.Point(46, 79);
         this.labelCalculatedY.Name = "labelCalculatedY";
         this.labelCalculatedY.Size = new System.Drawing.Size(24, 13);
         this.labelCalculatedY.TabIndex = 7;
         this.labelCalculatedY.Text = "y = ";
         // 
         // buttonSolve
         // 
         this.buttonSolve.Enabled = false;
         this.buttonSolve.Location = new System.Drawing.Point(217, 30);
         this.buttonSolve.Name = "buttonSolve";
         this.buttonSolve.Size = new System.Drawing.Size(75, 23);
         this.buttonSolve.TabIndex = 6;
         this.buttonSolve.Text = "Solve";
         this.buttonSolve.UseVisualStyleBackColor = true;
         this.buttonSolve.Click += new System.EventHandler(this.buttonSolve_Click);
         // 
         // textBoxDefineX
         // 
         this.textBoxDefineX.Location = new System.Drawing.Point(81, 30);
         this.textBoxDefineX.Name = "textBoxDefineX";
         this.textBoxDefineX.Size = new System.Drawing.Size(130, 20);
         this.textBoxDefineX.TabIndex = 5;
         this.textBoxDefineX.TextChanged += new System.EventHandler(this.textBoxDefineX_TextChanged);
         // 
         // labelDefineX
         // 
         this.labelDefineX.AutoSize = true;
         this.labelDefineX.Location = new System.Drawing.Point(12, 34);
         this.labelDefineX.Name = "labelDefineX";
         this.labelDefineX.Size = new System.Drawing.Size(58, 13);
         this.labelDefineX.TabIndex = 5;
         this.labelDefineX.Text = "Define x = ";
         // 
         // textBoxR2
         // 
         this.textBoxR2.Location = new System.Drawing.Point(76, 56);
         this.textBoxR2.Name = "textBoxR2";
         this.textBoxR2.ReadOnly = true;
         this.textBoxR2.Size = new System.Drawing.Size(153, 20);
         this.textBoxR2.TabIndex = 15;
         // 
         // textBoxY
         // 
         this.textBoxY.Location = new System.Drawing.Point(76, 21);
         this.textBoxY.Name = "textBoxY";
         this.textBoxY.ReadOnly = true;
         this.textBoxY.Size = new System.Drawing.Size(336, 20);
         this.textBoxY.TabIndex = 14;
         // 
         // labelR2
         // 
         this.labelR2.AutoSize = true;
         this.labelR2.Location = new System.Drawing.Point(30, 56);
         this.labelR2.Name = "labelR2";
         this.labelR2.Size = new System.Drawing.Size(39, 13);
         this.labelR2.TabIndex = 13;
         this.labelR2.Text = "R^2 = ";
         // 
         // labelY
         // 
         this.labelY.AutoSize = true;
         this.labelY.Location = new System.Drawing.Point(45, 21);
         this.labelY.Name = "labelY";
         this.labelY.Size = new System.Drawing.Size(24, 13);
         this.labelY.TabIndex = 12;
         this.labelY.Text = "y = ";
         // 
         // GraphPointsForm
         // 
         this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.ClientSize = new System.Drawing.Size(462, 290);
         this.Controls.Add(this.buttonCancel);
         this.Controls.Add(this.groupBoxTrendline);
         this.Controls.Add(this.textBoxR2);
         this.Controls.Add(this.textBoxY);
         this.Controls.Add(this.labelR2);
         this.Controls.Add(this.labelY);
         this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
         this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
         this.Name = "GraphPointsForm";
         this.Text = "Trendline Equation";
         this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.GraphPointsForm_FormClosing);
         this.groupBoxTrendline.ResumeLayout(false);
         this.groupBoxTrendline.PerformLayout();
         this.ResumeLayout(false);
         this.PerformLayout();
      }
   }
}
