using System.Windows.Forms;

namespace TPMidApp
{
    /// <summary>
    /// A window that lists the server's log lines as they are written.
    /// </summary>
    public class Form1 : Form
    {
        private ListBox msgList = new ListBox { Dock = DockStyle.Fill };

        public Form1()
        {
            Text = "TPMidApp";
            Controls.Add(msgList);
        }

        public void SetMessage(string msg)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => SetMessage(msg)));
                return;
            }
            msgList.Items.Add(msg);
        }
    }
}
