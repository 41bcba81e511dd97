using System;
using System.Drawing;
using System.Windows.Forms;

namespace EvroRix
{
    /// <summary>
    /// Shows the logo while the application space starts, then hands over to the main form and
    /// closes when it closes. A start that fails closes the splash, which ends the program.
    /// </summary>
    public class SplashScreen : Form
    {
        private readonly string[] m_args;

        public SplashScreen(string[] args)
        {
            m_args = args;
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(360, 180);
            BackColor = GlobalDefinitions.ControlDefaultBackColor;
            Controls.Add(new Label { Text = "Loading...", Dock = DockStyle.Bottom, TextAlign = ContentAlignment.MiddleCenter });
            Controls.Add(new PictureBox { Image = Properties.Resources.EvroRix, SizeMode = PictureBoxSizeMode.CenterImage, Dock = DockStyle.Fill });
            Shown += SplashScreen_Shown;
        }

        private void SplashScreen_Shown(object sender, EventArgs e)
        {
            Refresh();
            var appSpace = new ApplicationSpace(GlobalDefinitions.ApplicationOwner.EvroRix);
            if (!appSpace.Initialize(m_args))
            {
                Close();
                return;
            }
            Form mainForm = appSpace.GetMainForm();
            mainForm.FormClosed += (s, args) => Close();
            Hide();
            mainForm.Show();
        }
    }
}
