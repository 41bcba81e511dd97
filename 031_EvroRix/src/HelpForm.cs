using System;
using System.Drawing;
using System.Windows.Forms;

using static EvroRix.ApplicationSpace;

namespace EvroRix
{
    /// <summary>
    /// the help form
    /// </summary>
    public partial class HelpForm : Krypton.Toolkit.KryptonForm
    {
        //////////////////////////////////
        /// <summary>
        /// constructor
        /// </summary>
        public HelpForm()
        {
            // set the Icon before it's initialized in InitializeComponent.
            this.Icon = Properties.Resources.MainIcon;

            // initialize component(s)
            InitializeComponent();

        } //constructor

        /////////////////////////////////////////////////////////////////////
        /// <summary>
        /// browse to specified url
        /// </summary>
        /// <param name="url">url to browse</param>
        public void Navigate(string url)
        {
            // The Uri constructor requires an absolute address. A relative or malformed string
            // throws UriFormatException, and null throws ArgumentNullException.
            Uri uri = new Uri(url);
            // Assigning Url starts the navigation, and script errors on the page are suppressed by
            // the designer setting.
            this.webBrowserHelp.Url = uri;
        }

        /////////////////////////////////////////////////////////////////////
        /// <summary>
        /// handle FormClosing event.
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">e</param>
        private void HelpForm_FormClosing
            (object sender, System.Windows.Forms.FormClosingEventArgs e)
        {

        }

    } //class HelpForm
} //namespace
