using System.Windows.Forms;
using TruePlanningXLAddin.LocalResources;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Shows the help pages, from the help address the registry gives.
    /// </summary>
    public class HelpForm : Form
    {
        private WebBrowser wb_Help;

        public HelpForm()
        {
            this.Text = TpXlRes.Ribbon_Btn_Help;
            this.wb_Help = new WebBrowser { Dock = DockStyle.Fill };
            this.Controls.Add(this.wb_Help);
            this.Size = new System.Drawing.Size(900, 700);
        }

        public void Navigate(string url)
        {
            this.wb_Help.Navigate(url);
        }
    }
}
