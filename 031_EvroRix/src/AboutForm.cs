using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

using static EvroRix.ApplicationSpace;
using Krypton.Toolkit;

using Utility = TPDotNetDll.Utility;

namespace EvroRix
{
    /// <summary>
    /// AboutForm displays version and license information.
    /// </summary>
    public partial class AboutForm : KryptonForm
    {
        /////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// the constructor for AboutForm
        /// </summary>
        public AboutForm()
        {
            // InitializeComponent must run first, because the labels assigned below are created
            // there and would still be null before it.
            this.InitializeComponent();

            // Set the icon for this dialog box and the parent program.
            this.Icon = Properties.Resources.MainIcon;

            // get information about the running program
            System.Diagnostics.FileVersionInfo FileVersionInfo = ApplicationInfo.FileVersionInfo;

            // build the version text from the major/minor versions
            string version
                = FileVersionInfo.ProductMajorPart.ToString()
                    + "."
                    + FileVersionInfo.ProductMinorPart.ToString();

            // banner - product name
            this.aboutBannerLabel.Text = FileVersionInfo.ProductName;

            // product - product description, release number, and build number
            this.aboutProductLabel.Text
                = FileVersionInfo.FileDescription
                    + " " + version
                    + " (build "
                    + FileVersionInfo.ProductBuildPart.ToString() + "."
                    + FileVersionInfo.ProductPrivatePart.ToString() + ")";

            // copyright - copyright and legal trademark information
            this.aboutCopyrightLabel.Text
                = FileVersionInfo.LegalCopyright + " All rights reserved.";

            // address - web location of the program
            this.aboutLinkLabel.Text = ApplicationInfo.Website;

            // form title
            this.Text = FileVersionInfo.ProductName
                .Replace("®", "").Replace("™", "").Replace("©", ""); //remove symbols for title

            // license info
            this.aboutLicenseLabel.Text = LicenseInfo.DetailInformation;

            // get the license warning message and set it on the GUI
            aboutWarningLabel.Text = LicenseInfo.WarningMessage;
        } //constructor for AboutForm

        /////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// get the banner label.
        /// </summary>
        /// <returns>the banner label</returns>
        public Label GetBannerLabel()
        {
            return this.aboutBannerLabel;
        } //GetBannerLabel

        /////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// get the product label.
        /// </summary>
        /// <returns>the product label</returns>
        public Label GetProductLabel()
        {
            return this.aboutProductLabel;
        } //GetProductLabel

        /////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// get the copyright label.
        /// </summary>
        /// <returns>the copyright label</returns>
        public Label GetCopyrightLabel()
        {
            return this.aboutCopyrightLabel;
        } //GetCopyrightLabel

        /////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// get the link label, i.e. the Internet address.
        /// </summary>
        /// <returns>the link label</returns>
        public LinkLabel GetLinkLabel()
        {
            return this.aboutLinkLabel;
        } //GetLinkLabel

        /////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// get the license info label, which displays who the program
        /// is licensed to and when it expires.
        /// </summary>
        /// <returns>the license info label</returns>
        public Label GetLicenseLabel()
        {
            return this.aboutLicenseLabel;
        } //GetLicenseLabel

        /////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// get the license warning label, which displays the license
        /// warning message if necessary.
        /// </summary>
        /// <returns>the license warning label</returns>
        public Label GetWarningLabel()
        {
            return this.aboutWarningLabel;
        } //GetWarningLabel

        /////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// handle click event on Details button.
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">e</param>
        private void aboutLicenseDetailsBtn_Click(object sender, EventArgs e)
        {
            // OK and Details stay disabled while the tool runs, because this handler blocks the UI
            // thread until the tool exits.
            this.aboutOkBtn.Enabled = false;
            this.aboutLicenseDetailsBtn.Enabled = false;

            {
                // run the license client tool to show the license details
                ProcessStartInfo startInfo = new ProcessStartInfo
                {
                    FileName = System.IO.Path.Combine(ApplicationInfo.InstallDir, "LicenseClientTool.exe"),
                    Arguments = "-d",
                    CreateNoWindow = false,
                    UseShellExecute = true,
                    WindowStyle = ProcessWindowStyle.Normal,
                    WorkingDirectory = ApplicationInfo.InstallDir,

                };
                // With UseShellExecute the tool is resolved relative to
                // ApplicationInfo.InstallDir, and Process.Start can return null when no new
                // process is created.
                Process process = System.Diagnostics.Process.Start(startInfo);
                if (process == null)
                {
                    throw new System.ApplicationException
                        ("Error in RunShell "
                            + startInfo.FileName
                            + startInfo.Arguments);
                }

                // wait for the tool to exit
                if (!process.WaitForExit(1000 * 60 * 60)) //1 hour
                {
                    // Reached when the tool is still running after 1000 * 60 * 60 = 3,600,000 ms,
                    // that is one hour.
                    throw new System.ApplicationException
                        ("Timeout ( >1 hr. ) in RunShell "
                            + process.StartInfo.FileName
                            + process.StartInfo.Arguments);
                }

                // ExitCode is read only after WaitForExit has returned true, so the process has
                // ended.
                int ExitCode = process.ExitCode;
                // Any nonzero exit code from the tool is treated as an error.
                if (ExitCode != 0)
                {
                    throw new System.ApplicationException
                        ("Error " + ExitCode.ToString()
                            + " in RunShell "
                            + process.StartInfo.FileName
                            + process.StartInfo.Arguments);
                }
                // The buttons are re-enabled only on this path, after the tool has exited with
                // code 0.
                this.aboutOkBtn.Enabled = true;
                this.aboutLicenseDetailsBtn.Enabled = true;
            }
        } //aboutLicenseDetailsBtn_Click

        /////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// handle Click on the Ok button.
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">e</param>
        private void aboutOkBtn_Click(object sender, EventArgs e)
        {
            this.Close();
        } //aboutOkBtn_Click

        /////////////////////////////////////////////////////////////////////////
        /// <summary>
        /// handle Click on the System Info button.
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">e</param>
        private void aboutSysInfoBtn_Click(object sender, EventArgs e)
        {
            // The system information viewer is launched through the shared utility, and this form
            // keeps no state about it.
            Utility.RunSysInfo();
        } //aboutSysInfoBtn_Click

        /////////////////////////////////////////////////////////////////////////

        /// <summary>
        /// handle Click event on the Link Label.
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">e</param>
        private void aboutLinkLabel_LinkClicked
            (object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            // The label text is compared case-insensitively with a single fixed address. Anything
            // else is rejected before a process is started.
            if (this.aboutLinkLabel.Text.ToLower() != "www.product-site.example")
            {
                ApplicationSpace.EvroRixMessageBox.Show("Invalid URL");
                return;
            }

            try
            {
                // The fixed address is passed to the shell rather than the label text, so only
                // that address can ever be opened.
                ProcessStartInfo startInfo = new ProcessStartInfo
                {
                    FileName = "www.product-site.example",
                    Arguments = string.Empty,
                    CreateNoWindow = false,
                    UseShellExecute = true,
                    WindowStyle = ProcessWindowStyle.Normal,
                    WorkingDirectory = string.Empty,

                };
                Process process = System.Diagnostics.Process.Start(startInfo);

                // Process.Start can return null when the shell hands the address to a process that
                // is already running.
                if (process == null)
                {
                    throw new System.ApplicationException("Error in RunShell " +
                        startInfo.FileName + startInfo.Arguments);
                }
                //need to get program to close, if already open, so don't wait

            } // try
            catch (Exception ex)
            {
                // Every failure, including the null case above, is shown to the user here and is
                // not passed on to the caller.
                ApplicationSpace.EvroRixMessageBox.Show(ex.Message);
            } // catch
        } // aboutLinkLabel_LinkClicked

        /////////////////////////////////////////////////////////////////////
        /// <summary>
        /// show the dialog
        /// </summary>
        public new void ShowDialog()
        {
            // The dialog is shown only when the application runs standalone. In any other mode
            // this call returns without showing anything.
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                // Because this method hides ShowDialog with "new", a call made through a Form
                // reference bypasses the standalone check.
                base.ShowDialog();
            } //then ok to show
        }
        /////////////////////////////////////////////////////////////////////
        /// <summary>
        /// handle FormClosing event.
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">e</param>
        private void AboutForm_FormClosing
            (object sender, System.Windows.Forms.FormClosingEventArgs e)
        {

        }

    } //AboutForm
} //namespace
