using System;
using System.Drawing;
using System.Windows.Forms;

namespace TpXlInstaller
{
    /// <summary>
    /// The installer window: source and target folders, the Excel bitness, Install and Remove, and
    /// the message BusLogic returns.
    /// </summary>
    public class TpXLInstaller : Form
    {
        private readonly BusLogic busLogic = new BusLogic();
        private readonly TextBox textBoxSrcDir = new TextBox();
        private readonly TextBox textBoxTargetDir = new TextBox();
        private readonly CheckBox checkBoxIs64 = new CheckBox { Text = "64-bit Excel", Location = new Point(110, 68), AutoSize = true };
        private readonly TextBox textBoxResult = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical };

        public TpXLInstaller()
        {
            Text = "TruePlanningXL Installer";
            ClientSize = new Size(460, 260);
            AddRow("Source folder:", textBoxSrcDir, 12);
            AddRow("Target folder:", textBoxTargetDir, 40);
            Controls.Add(checkBoxIs64);
            AddButton("Install", 110, buttonInstall_Click);
            AddButton("Remove", 200, buttonRemove_Click);
            textBoxResult.SetBounds(12, 128, 436, 120);
            Controls.Add(textBoxResult);
        }

        private void AddRow(string label, TextBox textBox, int top)
        {
            Controls.Add(new Label { Text = label, Location = new Point(12, top + 3), AutoSize = true });
            textBox.SetBounds(110, top, 338, 20);
            Controls.Add(textBox);
        }

        private void AddButton(string text, int left, EventHandler click)
        {
            Button button = new Button { Text = text, Location = new Point(left, 96), Size = new Size(84, 23) };
            button.Click += click;
            Controls.Add(button);
        }

        private void buttonInstall_Click(object sender, EventArgs e)
        {
            busLogic.SetSrcDir(textBoxSrcDir.Text);
            busLogic.SetTargetDir(textBoxTargetDir.Text);
            textBoxResult.Text = busLogic.Install(checkBoxIs64.Checked);
        }

        private void buttonRemove_Click(object sender, EventArgs e)
        {
            textBoxResult.Text = busLogic.Remove();
        }
    }
}
