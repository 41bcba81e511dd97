using System;
using System.Drawing;
using System.Windows.Forms;

namespace LicenseClientTool
{
    /// <summary>
    /// Main window: the licence server to ask and the three screens. "-d", as the About dialogs pass
    /// it, opens the licence details alone.
    /// </summary>
    public class LicenseClientTool : Form
    {
        private readonly TextBox textBoxLicenseType = new TextBox();
        private readonly TextBox textBoxServerName = new TextBox();
        private readonly TextBox textBoxPortNumber = new TextBox();

        public LicenseClientTool()
        {
            Text = "License Client Tool";
            ClientSize = new Size(320, 150);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            AddRow("License type:", textBoxLicenseType, 12);
            AddRow("Server:", textBoxServerName, 40);
            AddRow("Port:", textBoxPortNumber, 68);
            AddButton("Details", 12, (s, e) => new LicenseDetails(textBoxLicenseType.Text, textBoxServerName.Text, textBoxPortNumber.Text, "").ShowDialog(this));
            AddButton("Borrow", 112, (s, e) => new LicenseBorrow(textBoxLicenseType.Text, textBoxServerName.Text, textBoxPortNumber.Text).ShowDialog(this));
            AddButton("Agreement", 212, (s, e) => new LicenseAgreement().ShowDialog(this));
        }

        private void AddRow(string label, TextBox textBox, int top)
        {
            Controls.Add(new Label { Text = label, Location = new Point(12, top + 3), AutoSize = true });
            textBox.SetBounds(100, top, 208, 20);
            Controls.Add(textBox);
        }

        private void AddButton(string text, int left, EventHandler click)
        {
            Button button = new Button { Text = text, Location = new Point(left, 110), Size = new Size(96, 23) };
            button.Click += click;
            Controls.Add(button);
        }

        /// <summary>Shows a message from the licence server, whose text may run over many lines.</summary>
        public static void ShowMessageBox(string text, string caption)
        {
            MessageBox.Show(text, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        /// <summary>True when text is a GUID; guid then holds it in its standard form.</summary>
        public static bool IsValidGuidString(string text, out string guid)
        {
            Guid parsed;
            bool valid = Guid.TryParse(text, out parsed);
            guid = valid ? parsed.ToString() : null;
            return valid;
        }

        [STAThread]
        public static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            if (Array.IndexOf(args, "-d") >= 0)
                new LicenseDetails("", "", "", "").ShowDialog();
            else
                Application.Run(new LicenseClientTool());
        }
    }
}
