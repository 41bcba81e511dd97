/*
 * Fills an about dialog from the running assembly's file version data and from license data, then
 * wires its buttons to open the website, run a license tool with a details flag, show system
 * information, or close. Both models live in static fields built once, when the class is first
 * used. The constructor must call InitializeComponent before SetDefaultValues, because the latter
 * writes into the named text elements that the markup creates.
 */
using System;
using System.Windows;
using LicenseManager;
using TPDotNetDll;
using TrueViewerViewModels.Interfaces;

namespace TrueViewerMain {
    /// <summary>
    /// Interaction logic for AboutView.xaml
    /// </summary>
    public partial class AboutView : Window {
        ///////////////////////
        // Members

        public static ApplicationInfo ApplicationInfoModel = new ApplicationInfo (System.Reflection.Assembly.GetExecutingAssembly ());
        /// <summary>
        /// Reads ApplicationInfoModel.CountryCode, so this field must stay declared after
        /// ApplicationInfoModel; static initializers run in textual order.
        /// </summary>
        public static LicenseInfo LicenseInfoModel = new LicenseInfo (CPLicenseManager.FRAMEWORK_ENTITY_TYPE_TRUEEXPLORER_M, ApplicationInfoModel.CountryCode);

        ///////////////////////////
        // Public methods

        public AboutView ()
        {
            InitializeComponent ();
            SetDefaultValues ();
        }

        public void SetDefaultValues ()
        {
            var fileInfoData = ApplicationInfoModel.FileVersionInfo;
            var version = fileInfoData.ProductMajorPart.ToString () + "." + fileInfoData.ProductMinorPart.ToString ();

            // This sets the banner text of the window
            this.BannerText.Text = fileInfoData.ProductName;

            this.ProductText.Text = fileInfoData.FileDescription + " " + version + " (build " + fileInfoData.ProductBuildPart.ToString () + "." + fileInfoData.ProductPrivatePart.ToString () + ")";
            this.CopyRight.Text = fileInfoData.LegalCopyright + " All rights reserved.";
            this.WebsiteLinkText.Text = ApplicationInfoModel.Website;

            // Sets the overall title Of the window
            this.Title = fileInfoData.ProductName.Replace ("®", "").Replace ("™", "").Replace ("©", "");

            this.CurrentLicense.Text = LicenseInfoModel.DetailInformation;
            this.WaringMessage.Text = LicenseInfoModel.WarningMessage;
        }

        ///////////////////////////////
        // Event Handlers

        private void WebsiteLink_Click (object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process.Start (this.WebsiteLinkText.Text);
        }

        private void Details_Click (object sender, RoutedEventArgs e)
        {
            TPDotNetDll.Utility.RunShell (ApplicationInfoModel.InstallDir, "LicenseClientTool.exe", true, false, "-d");
        }

        private void SystemInformation_Click (object sender, RoutedEventArgs e)
        {
            TPDotNetDll.Utility.RunSysInfo ();
        }

        private void OK_Click (object sender, RoutedEventArgs e)
        {
            Close ();
        }
    }
}
