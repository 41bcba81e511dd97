/*
 * Shows a dialog that places a CheckForUpdatesControl, built from the application's description
 * and build number, in the top row of a two-row table, with an OK button in the bottom row.
 * Clicking OK or closing the window only hides the form, so the same instance can be shown again.
 */
using Krypton.Toolkit;
using GalvaNo;

namespace EvroRix
{
    public class CheckForUpdatesForm : KryptonForm
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelCheckForUpdates;
        private System.Windows.Forms.Button buttonOK;

        public CheckForUpdatesForm()
        {
            this.Icon = Properties.Resources.MainIcon;

            InitializeComponent();

            // Must run after InitializeComponent, because it adds into
            // tableLayoutPanelCheckForUpdates, which InitializeComponent creates.
            this.Initialize();
        }

        private void Initialize()
        {
            CheckForUpdatesControl checkForUpdatesControl = new CheckForUpdatesControl(ApplicationSpace.ApplicationInfo.Description,
                                                                                       ApplicationSpace.ApplicationInfo.BuildNumber);
            checkForUpdatesControl.Dock = System.Windows.Forms.DockStyle.Fill;
            // Cell (0,0) is the 100-percent row, so the control takes all the height left over by
            // the auto-sized button row.
            tableLayoutPanelCheckForUpdates.Controls.Add(checkForUpdatesControl, 0, 0);
        }

        private void buttonOK_Click(object sender, System.EventArgs e)
        {
            // Close raises FormClosing with CloseReason.UserClosing, and the handler below cancels
            // it and hides the form instead.
            this.Close();
        }

        /// <summary>
        /// A user close is cancelled and the form hidden, so the same instance can be shown again.
        /// </summary>
        private void CheckForUpdatesForm_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            if (e.CloseReason == System.Windows.Forms.CloseReason.UserClosing)
            {
                this.Hide();
                e.Cancel = true;
            }
        }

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
            this.tableLayoutPanelCheckForUpdates = new System.Windows.Forms.TableLayoutPanel();
            this.buttonOK = new System.Windows.Forms.Button();
            this.tableLayoutPanelCheckForUpdates.SuspendLayout();
            this.SuspendLayout();
            this.tableLayoutPanelCheckForUpdates.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(187)))), ((int)(((byte)(206)))), ((int)(((byte)(230)))));
            this.tableLayoutPanelCheckForUpdates.ColumnCount = 1;
            this.tableLayoutPanelCheckForUpdates.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelCheckForUpdates.Controls.Add(this.buttonOK, 0, 1);
            this.tableLayoutPanelCheckForUpdates.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelCheckForUpdates.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanelCheckForUpdates.Name = "tableLayoutPanelCheckForUpdates";
            this.tableLayoutPanelCheckForUpdates.RowCount = 2;
            this.tableLayoutPanelCheckForUpdates.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelCheckForUpdates.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelCheckForUpdates.Size = new System.Drawing.Size(575, 257);
            this.tableLayoutPanelCheckForUpdates.TabIndex = 0;
            this.buttonOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonOK.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(213)))), ((int)(((byte)(227)))), ((int)(((byte)(242)))));
            this.buttonOK.Location = new System.Drawing.Point(497, 231);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 0;
            this.buttonOK.Text = "OK";
            this.buttonOK.UseVisualStyleBackColor = false;
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(575, 257);
            this.Controls.Add(this.tableLayoutPanelCheckForUpdates);
            this.Name = "CheckForUpdatesForm";
            this.Text = "Check For Updates";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.CheckForUpdatesForm_FormClosing);
            this.tableLayoutPanelCheckForUpdates.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
