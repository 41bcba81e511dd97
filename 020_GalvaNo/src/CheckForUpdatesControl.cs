/*
 * Renders version-update messages for a product as HTML in an embedded browser and opens
 * vendor-site links externally. The constructor stores the name and version, then renders; every
 * visibility change renders again, initializing Globals first if its drive is null.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace GalvaNo
{
    public partial class CheckForUpdatesControl : UserControl
    {
        private string _productName;
        private string _productVersion;

        public CheckForUpdatesControl(string productName, string productVersion)
        {
            InitializeComponent();
            this._productName = productName;
            this._productVersion = productVersion;
            ShowUpdates();
        }

        private void ShowUpdates()
        {
            if (Globals.CloudDrive == null)
            {
                Globals.Initialize();
            }

            CheckForUpdatesEngine checkForUpdatesEngine = new CheckForUpdatesEngine(Globals.CloudDrive);
            DisplayHtml(checkForUpdatesEngine.GetVersionUpdateMessages(_productName, _productVersion, true));
        }

        private void DisplayHtml(string html)
        {
            // clear existing content
            webBrowserCheckForUpdates.Navigate("about:blank");
            // Document is null before any page loads, so the write is skipped then.
            if (webBrowserCheckForUpdates.Document != null)
            {
                webBrowserCheckForUpdates.Document.Write(string.Empty);
            }
            webBrowserCheckForUpdates.DocumentText = html;
        }

        private void webBrowserCheckForUpdates_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            Uri url = e.Url;
            // Only absolute http or https links to the vendor host leave the control; about:blank
            // and DocumentText loads stay inside.
            if (url != null && url.IsAbsoluteUri
                && (url.Scheme == Uri.UriSchemeHttp || url.Scheme == Uri.UriSchemeHttps)
                && string.Equals(url.Host, "www.product-vendor.example", StringComparison.OrdinalIgnoreCase))
            {
                // Cancel first so the embedded browser does not load the page too.
                e.Cancel = true;
                System.Diagnostics.Process.Start(url.AbsoluteUri);
            }
        }

        /// <summary>
        /// Fires when hiding as well as showing, so both refetch the messages.
        /// </summary>
        private void CheckForUpdatesControl_VisibleChanged(object sender, EventArgs e)
        {
            ShowUpdates();
        }
    }
}
