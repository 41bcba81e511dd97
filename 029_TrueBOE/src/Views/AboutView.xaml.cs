using System;
using System.Diagnostics;
using System.Windows;
using TrueBOE.Model;
using TPDotNetDll;

namespace TrueBOE.Views
{
    /// <summary>
    /// Interaction logic for AboutView.xaml
    /// </summary>
    public partial class AboutView : Window
    {
        public AboutView(Window owner)
        {
            InitializeComponent();

            this.Owner = owner;

            SetDefaultValues();
        }

        public void SetDefaultValues()
        {
            FileVersionInfo fileVersionInfo = Global.ApplicationInfo.FileVersionInfo;

            // Version is major.minor from the product version parts. For example, parts 3, 2, 105,
            // 7 give "3.2" here and "(build 105.7)" on the product line below.
            string fileVersion = fileVersionInfo.ProductMajorPart.ToString() + "." + fileVersionInfo.ProductMinorPart.ToString();

            this.BannerText.Text = fileVersionInfo.ProductName;
            this.ProductText.Text = fileVersionInfo.FileDescription + " " + fileVersion + " (build " + fileVersionInfo.ProductBuildPart.ToString() + "." + fileVersionInfo.ProductPrivatePart.ToString() + ")";
            this.CopyRight.Text = fileVersionInfo.LegalCopyright + " All rights reserved.";
            this.WebsiteLinkText.Text = Global.ApplicationInfo.Website;
            this.Title = fileVersionInfo.ProductName.Replace("®", "").Replace("™", "").Replace("©", "");
            this.CurrentLicense.Text = Global.LicenseInfo.DetailInformation;
            this.WaringMessage.Text = Global.LicenseInfo.WarningMessage;
        }

        private void WebsiteLink_Click(object sender, RoutedEventArgs e)
        {
            // Starts whatever the link text currently shows, which is the Website value set in
            // SetDefaultValues.
            Process.Start(WebsiteLinkText.Text);
        }

        private void Details_Click(object sender, RoutedEventArgs e)
        {
            // Runs an executable from the install directory with the "-d" argument.
            Utility.RunShell(Global.ApplicationInfo.InstallDir, "LicenseClientTool.exe", true, false, "-d");
        }

        private void SystemInformation_Click(object sender, RoutedEventArgs e)
        {
            Utility.RunSysInfo();
        }

        private void OK_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
