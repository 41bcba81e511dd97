using System;
using System.Linq;
using System.Windows.Forms;

namespace TruePlannerHost
{
    /// <summary>The client's window: File (Save, Exit), Tools with the add-ins' commands, and the project's cost objects.</summary>
    public class HostForm : Form
    {
        readonly ClientApplication _client;
        readonly ToolStripMenuItem _tools = new ToolStripMenuItem("&Tools");
        readonly ListBox _costObjects = new ListBox { Dock = DockStyle.Fill };

        public HostForm(ClientApplication client)
        {
            _client = client;
            Text = "TruePlanner - " + client.Project?.Name;
            var file = new ToolStripMenuItem("&File");
            file.DropDownItems.Add(new ToolStripMenuItem("&Save", null, (s, e) => _client.Project.Save(), Keys.Control | Keys.S));
            file.DropDownItems.Add(new ToolStripMenuItem("E&xit", null, (s, e) => Close()));
            var menu = new MenuStrip();
            menu.Items.Add(file);
            menu.Items.Add(_tools);
            Controls.Add(_costObjects);
            Controls.Add(menu);
            MainMenuStrip = menu;
            _costObjects.SelectedIndexChanged += (s, e) =>
                _client.Project.SelectedCostObject = _client.Project.CostObjects.Cast<TruePlanningApi_16_4.CostObjectClass>().ElementAtOrDefault(_costObjects.SelectedIndex);
            _client.CommandAdded += AddCommand;
            foreach (string title in _client.CommandAddIns.Keys) AddCommand(title);
            FormClosed += (s, e) => _client.Close();
            ShowCostObjects();
        }

        void AddCommand(string title) => _tools.DropDownItems.Add(new ToolStripMenuItem(title, null, (s, e) => _client.Run(title)));

        void ShowCostObjects()
        {
            if (_client.Project == null) return;
            foreach (TruePlanningApi_16_4.CostObjectClass co in _client.Project.CostObjects)
                _costObjects.Items.Add(new string(' ', 2 * (co.Level - 1)) + co.Name);
        }
    }
}
