namespace GalvaNo
{
    partial class CheckForUpdatesControl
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
            webBrowserCheckForUpdates = new System.Windows.Forms.WebBrowser();
            SuspendLayout();
            // 
            // webBrowserCheckForUpdates
            // 
            webBrowserCheckForUpdates.Dock = System.Windows.Forms.DockStyle.Fill;
            webBrowserCheckForUpdates.Location = new System.Drawing.Point(0, 0);
            webBrowserCheckForUpdates.MinimumSize = new System.Drawing.Size(20, 20);
            webBrowserCheckForUpdates.Name = "webBrowserCheckForUpdates";
            webBrowserCheckForUpdates.ScriptErrorsSuppressed = true;
            webBrowserCheckForUpdates.Size = new System.Drawing.Size(724, 493);
            webBrowserCheckForUpdates.TabIndex = 0;
            webBrowserCheckForUpdates.Navigating += new System.Windows.Forms.WebBrowserNavigatingEventHandler(this.webBrowserCheckForUpdates_Navigating);
            // 
            // CheckForUpdatesControl
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(webBrowserCheckForUpdates);
            Name = "CheckForUpdatesControl";
            Size = new System.Drawing.Size(724, 493);
            VisibleChanged += new System.EventHandler(this.CheckForUpdatesControl_VisibleChanged);
            ResumeLayout(false);
        }
        #endregion

        private System.Windows.Forms.WebBrowser webBrowserCheckForUpdates;
    }
}
