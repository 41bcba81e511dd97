using System;
using System.Windows.Forms;
using System.Drawing;

using ModelCenter;
using Melnoro.Util;

namespace Melnoro.PlugIn.Forms
{
	public partial class LANVEMEXAddVarCtl : UserControl
	{
		TreeNode _treeNode;
		bool _showHint = true;
		bool _requestClose = false;
		LANVEMEXVarsCtl _varsCtl;

		// The constructor takes the vars control and the tree node so we know who to ping when it's time to close.
		public LANVEMEXAddVarCtl(LANVEMEXVarsCtl varsCtl, TreeNode treeNode)
		{
			_treeNode = treeNode;
			_varsCtl = varsCtl;
			InitializeComponent();
			textBox.Text = "<type variable names here>";
			textBox.ForeColor = Color.LightGray;
			textBox.Select(0, 0);
		}

		// This method returns all the names of the variables that the user wants to add.  This method also creates a new LANVEMEXVarInfo object for each name,
		// so that we don't have to do it in the VarsCtl object.
		public LANVEMEXVarInfo[] getItems()
		{
			string text = _getText();
			if (text.Length == 0)
				return null;

			char[] splitter = { ',' };
			string[] rawItems = text.Split(splitter, StringSplitOptions.RemoveEmptyEntries);

			// With a group name "G", the input "x, y" gives the names "G.x" and "G.y"; a null
			// group name adds no prefix.
			string groupName = _varsCtl.getGroupName(_treeNode.Parent);
			// "parseState" is a static method to convert the strings in the drop down to LANVEMEXState enums.
			LANVEMEXState state = LANVEMEXVarInfo.parseState(comboBox.Text);
			LANVEMEXVarInfo[] vars = new LANVEMEXVarInfo[rawItems.Length];
			for (int i = 0; i < rawItems.Length; i++)
			{
				string name;
				if (groupName != null)
					name = groupName + "." + rawItems[i].Trim();
				else
					name = rawItems[i].Trim();
				LANVEMEXVarInfo info = new LANVEMEXVarInfo(name, state);
				vars[i] = info;
			}
			return vars;
		}

		private string _getText()
		{
			// While the hint is showing, its text counts as empty so it is never added as a name.
			if (_showHint == true)
				return "";
			else
				return textBox.Text.Trim();
		}

		private void textBox_MouseDown(object sender, MouseEventArgs e)
		{
			if (_showHint == true)
			{
				_showHint = false;
				textBox.Text = "";
				textBox.ForeColor = Color.Black;
			}
		}

		public bool focus()
		{
			return textBox.Focus();
		}

		private void LANVEMEXAddVarCtl_Leave(object sender, System.EventArgs e)
		{
			_requestClose = true;
		}

		/// <summary>
		/// Leave, Enter and Escape only set _requestClose; the check, the adding and the disposal
		/// run here on the next tick instead of inside those handlers.
		/// </summary>
		private void closeTimer_Tick(object sender, EventArgs e)
		{
			if (_requestClose == true)
			{
				// Stop ticking while the check runs so it is not entered again.
				closeTimer.Enabled = false;

				// Check the validity of the variables.
				LANVEMEXVarInfo[] vars = null;
				try
				{
					vars = getItems();
					_checkVars(vars);
				}
				catch (LANVEMEXException ex)
				{
					ex.show();
					// Re-arm the timer and clear the flag so the editor stays open until the next
					// Leave, Enter or Escape.
					closeTimer.Enabled = true;
					_requestClose = false;
					
					// The text was probably causing an error, so select it.
					textBox.Focus();
					textBox.Select(0, textBox.Text.Length);
					return;
				}

				if (vars != null)
				{
					foreach (LANVEMEXVarInfo var in vars)
					{
						// Adds the info to the _varsCtl
						_varsCtl.addVar(var);
					}
				}

				this.Dispose();
			}
		}

		private void _checkVars(LANVEMEXVarInfo[] vars)
		{
			if (vars == null)
				return;
			for (int i = 0; i < vars.Length; i++)
			{
				LANVEMEXVarInfo v;

				// For each variable, check to see if there are any later variables in the array that match.
				v = vars[i];
				// Only later entries are compared, so each pair is checked once and the first
				// duplicate throws.
				for (int j = i + 1; j < vars.Length; j++)
				{
					// The same name is allowed once as a group and once as a variable.
					if (v.isGroup == vars[j].isGroup && v.name == vars[j].name)
					{
						string type;
						if (v.isGroup == true)
							type = "Group";
						else
							type = "Variable";
						string msg = type + " name specified more than once.\n" + type + ": \"" + v.name + "\"";
						LANVEMEXException e = new LANVEMEXException("Could not add variable", msg);
						throw e;
					}
				}
			}

			// Check the variables against the ones already under the parent node.
			for (int i = 0; i < vars.Length; i++)
			{
				LANVEMEXVarInfo v;
				v = vars[i]; 
				TreeNodeCollection tn = _treeNode.Parent.Nodes;
				foreach (TreeNode t in tn)
				{
					LANVEMEXVarInfo t2 = (LANVEMEXVarInfo)t.Tag;
					// Nodes without a LANVEMEXVarInfo tag are skipped.
					if (t2 == null)
						continue;
					if (v.name == t2.name && v.isGroup == t2.isGroup)
					{
						string type;
						if (v.isGroup == true)
							type = "Group";
						else
							type = "Variable";
						string msg = type + " name already exists.\n" + type + ": \"" + v.name + "\"";
						LANVEMEXException e = new LANVEMEXException("Could not add variable", msg);
						throw e;
					}
				}
			}
		}

		private void _keyDown(object sender, KeyEventArgs e)
		{
			if (_showHint == true)
			{
				_showHint = false;
				textBox.Text = "";
				textBox.ForeColor = Color.Black;
			}

			if (e.KeyCode == Keys.Tab)
			{
				if (textBox.Focused == true)
					comboBox.Focus();
				else
					textBox.Focus();
			}
			else if (e.KeyCode == Keys.Escape)
			{
				// Clearing the text makes getItems return null, so Escape closes the editor
				// without adding anything.
				textBox.Text = "";
				_requestClose = true;
				_treeNode.TreeView.SelectedNode = _treeNode.Parent;
			}
			else if (e.KeyCode == Keys.Return || e.KeyCode == Keys.Enter)
			{
				_requestClose = true;
			}
		}

		private void textBox_KeyDown(object sender, KeyEventArgs e)
		{
			_keyDown(sender, e);
		}

		private void textBox_KeyPress(object sender, KeyPressEventArgs e)
		{
			// Enter is consumed here as a character; the close itself is requested in _keyDown.
			if (e.KeyChar == 13)
				e.Handled = true;
		}

		private void comboBox_KeyDown(object sender, KeyEventArgs e)
		{
			_keyDown(sender, e);
		}
	}
}
