namespace VelvoMex
{
	partial class FindingDataUserControl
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
            this.kryptonDataGridViewFindingData = new Krypton.Toolkit.KryptonDataGridView();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewFindingData)).BeginInit();
            this.SuspendLayout();
            // 
            // kryptonDataGridViewFindingData
            // 
            this.kryptonDataGridViewFindingData.AllowUserToAddRows = false;
            this.kryptonDataGridViewFindingData.AllowUserToDeleteRows = false;
            this.kryptonDataGridViewFindingData.AllowUserToResizeRows = false;
            this.kryptonDataGridViewFindingData.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.kryptonDataGridViewFindingData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.kryptonDataGridViewFindingData.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonDataGridViewFindingData.Location = new System.Drawing.Point(0, 0);
            this.kryptonDataGridViewFindingData.Name = "kryptonDataGridViewFindingData";
            this.kryptonDataGridViewFindingData.ReadOnly = true;
            this.kryptonDataGridViewFindingData.RowHeadersVisible = false;
            this.kryptonDataGridViewFindingData.Size = new System.Drawing.Size(461, 309);
            this.kryptonDataGridViewFindingData.TabIndex = 0;
            // 
            // FindingDataUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.kryptonDataGridViewFindingData);
            this.Name = "FindingDataUserControl";
            this.Size = new System.Drawing.Size(461, 309);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonDataGridViewFindingData)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        private Krypton.Toolkit.KryptonDataGridView kryptonDataGridViewFindingData;
    }
}
