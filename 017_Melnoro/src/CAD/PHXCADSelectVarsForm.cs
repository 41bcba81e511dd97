/*
 * A dialog that asks a CAD session for its variables and lets the user tick the ones to include,
 * shown either as a flat list or filtered by a dot-separated group tree. The constructor runs the
 * query on a BackgroundWorker and waits for it; the completion handler wraps each result in a
 * LANVEMEXVarHolder, pre-ticks those already in the passed-in list, and builds the tree. Every
 * filter or view change rebuilds _items, the sorted rows behind the virtual ListView, from
 * _cadVars; rows point back to their holders through Tag, so ticks live in the holders and survive
 * rebuilds. Window size, view and filter toggles are stored in the tool's plug-in registry between
 * uses, and checkedVars returns the final selection.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using PlugInMetaData;
using Melnoro;
using Melnoro.Util;
using Melnoro.PlugIn;
using System.Drawing;
using System.ComponentModel;
using System.Collections.Generic;
using System.Threading;
using System.Diagnostics;
using Melnoro.Resources;

namespace Melnoro.CAD
{
	[ComVisible(false)]
	public class PHXCADSelectVarsForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Header-item mask and format flags plus message numbers for the list's native header
		/// control, used by varList_ColumnClick to draw a sort arrow in the clicked column.
		/// </summary>
		public const int HDI_FORMAT=0x0004;
		public const int HDI_IMAGE=0x0020;
		public const int HDI_DI_SETITEM=0x0040;

		public const int HDF_LEFT=0;
		public const int HDF_RIGHT=1;
		public const int HDF_CENTER=2;
		public const int HDF_JUSTIFYMASK=0x0003;
		public const int HDF_STRING=0x4000;
		public const int HDF_BITMAP_ON_RIGHT=0x1000;
		public const int HDF_IMAGE=0x0800;

		/// <summary>
		/// LVM_GETHEADER returns the window handle of the ListView's header control.
		/// </summary>
		public const int LVM_FIRST            = 0x1000;
		public const int LVM_GETHEADER        = LVM_FIRST + 31;

		public const int HDM_FIRST=0x1200;
		public const int HDM_SETIMAGELIST=(HDM_FIRST+8);
		public const int HDM_GETIMAGELIST=(HDM_FIRST+9);
		public const int HDM_GETITEM=(HDM_FIRST+11);
		public const int HDM_SETITEM=(HDM_FIRST+12);

        /// <summary>
        /// Two imports of the same SendMessage entry point, differing only in whether lParam is a
        /// raw pointer or an HDITEM passed by reference.
        /// </summary>
        [DllImport("user32", EntryPoint = "SendMessage")]
		static extern IntPtr SendMessageINT(IntPtr Handle,int msg,IntPtr wParam,IntPtr lParam);

        [DllImport("user32", EntryPoint = "SendMessage")]
        static extern IntPtr SendMessageITEM(IntPtr Handle, int msg, IntPtr wParam, ref HDITEM lParam);

        /// <summary>
        /// Passed by reference to HDM_SETITEM, so the field order has to follow the native header
        /// item layout.
        /// </summary>
        public struct HDITEM
        {
            public int mask;
            public int cxy;
            [MarshalAs(UnmanagedType.LPTStr)]
            public string pszText;
            public IntPtr hbm;
            public int cchTextMax;
            public int fmt;
            public int lParam;
            public int iImage;
            public int iOrder;
        };

		public static IntPtr SendMessage( IntPtr Handle, int msg, IntPtr wParam, IntPtr lParam )
		{
			return SendMessageINT( Handle, msg, wParam, lParam );
		}

        public static IntPtr SendMessage(IntPtr Handle, int msg, IntPtr wParam, ref HDITEM lParam)
		{
            return SendMessageITEM(Handle, msg, wParam, ref lParam);
		}


		/// <summary>
		/// _cadVars holds every variable from the query and feeds both the tree and the list;
		/// _plugInVars holds the variables chosen earlier and is only read to pre-tick matches;
		/// _items holds the rows now shown, in display order.
		/// </summary>
		PlugInMetaData.IPlugInMetaData _metadata;
		PHXCADSession _cadSession;
		string _rootName;
		List<LANVEMEXVarHolder> _cadVars = new List<LANVEMEXVarHolder>();
		List<LANVEMEXVarInfo> _plugInVars;
		List<ListViewItem> _items = new List<ListViewItem>();
		/// <summary>
		/// Sorting starts on column 0 (Name), ascending.
		/// </summary>
		LVIComparer _comparer = new LVIComparer(0);
		/// <summary>
		/// Set only when the variable query fails; it stays null on success, so a caller can check
		/// it after construction.
		/// </summary>
		public Exception queryException;
		public LANVEMEXNames _names;

		public PHXCADSelectVarsForm(PHXCADSession cadSession, string rootName, List<LANVEMEXVarInfo> checkedVars):this(cadSession,rootName,checkedVars,null)
		{
		}

		public PHXCADSelectVarsForm(PHXCADSession cadSession, string rootName, List<LANVEMEXVarInfo> checkedVars, IPlugInMetaData metadata)
		{
			_metadata = metadata;
			_cadSession = cadSession;
			_rootName = rootName;
			_plugInVars = checkedVars;
			// Must be created before the worker starts, because the completion handler uses it to
			// rename variables.
			_names = new LANVEMEXNames( cadSession.GetType().Assembly );
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// The show/hide button appears only for sessions that support visibility; its tooltip
			// gets the tool name appended.
			if(_cadSession.supportsVisibility)
			{
				this.showHideMenuItem.ToolTipText += " " + _cadSession.toolName;
				this.showHideMenuItem.Checked = _cadSession.visible;
			}
			else
			{
				this.showHideMenuItem.Visible = false;
				this.showHideSeparator.Visible = false;
			}

			// hide the user variabled filter, if requested
			if (cadSession.hideUserVarFilter )
			{
				showOnlyUserVarsButton.Visible=false;
			}

			// Reads the list's current extended style and ORs in double buffering, so existing
			// extended styles are kept and repaints after Invalidate flicker less.
			const int LVM_GETEXTENDEDLISTVIEWSTYLE = LVM_FIRST + 55;
			const int LVM_SETEXTENDEDLISTVIEWSTYLE = LVM_FIRST + 54;
			const int LVS_EX_DOUBLEBUFFER = 0x00010000;

			int newstyle = Win32.SendMessage(varList.Handle,LVM_GETEXTENDEDLISTVIEWSTYLE,0,0);
			newstyle |=LVS_EX_DOUBLEBUFFER;
			Win32.SendMessage(varList.Handle,LVM_SETEXTENDEDLISTVIEWSTYLE,0,newstyle);


			// Blocks the constructor until the query finishes while still pumping messages every
			// 50 ms, so the completion handler runs on this thread and fills _cadVars and the tree
			// before the form is shown.
			queryCADWorker.RunWorkerAsync();
			while( queryCADWorker.IsBusy )
			{
				Application.DoEvents();
				Thread.Sleep( 50 );
			}

			// The "_cadIcon" image used by the tree root is added only when metadata is given; the
			// three-argument constructor passes null.
			if(_metadata != null)
			{
				string iconLoc = _metadata.getIconLocation();
				imageList.Images.Add("_cadIcon", new Icon(iconLoc));
			}
			// The help file is plugin.chm in the folder of the CAD tool's assembly;
			// helpButton_Click builds the same path.
			string helpfile = LANVEMEXPlugInUtilities.getAssemblyPath(_cadSession.getCADToolAssembly()) + @"\plugin.chm";
			this.helpProvider.HelpNamespace = helpfile;
		}

		/// <summary>
		/// Restores the saved layout and toggles, then fills the list. Any exception, such as a
		/// missing registry value, skips the remaining steps, including _refreshVarList.
		/// </summary>
		private void PHXCADSelectVarsForm_Load(object sender, EventArgs e)
		{
			// load prior window position
			try
			{
				LANVEMEXPlugInRegistry reg = new LANVEMEXPlugInRegistry(_cadSession.toolName);
				Size size = new Size((int)(reg[REG_W]),(int)(reg[REG_H]));
				Point loc = new Point((int)(reg[REG_X]),(int)(reg[REG_Y]));
				this.Size = size;
				this.Location = loc;

				if((string)(reg[REG_VIEW])=="List")
				{
					this.treeViewToolStripButton.Checked = false;
					this.listViewToolStripButton.Checked = true;
					this.splitContainer1.Panel1Collapsed = true;
				}
				else
				{
					this.treeViewToolStripButton.Checked = true;
					this.listViewToolStripButton.Checked = false;
					this.splitContainer1.Panel1Collapsed = false;
				}

				// Compared as text because the closing handler stores the bool values, whose
				// ToString gives "True" or "False".
				this.showOnlySelectedButton.Checked = (reg[REG_SELECTED_VARS].ToString() == "True");
				this.showOnlyUserVarsButton.Checked = (reg[REG_USER_VARS].ToString() == "True");

				_refreshVarList();
			}
			catch( Exception ) {}
		}

		private void PHXCADSelectVarsForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			// save window position
			LANVEMEXPlugInRegistry reg = new LANVEMEXPlugInRegistry(_cadSession.toolName);
			// Closing is cancelled unless DialogResult is OK or Cancel. For example,
			// okButton_Click sets No when the user declines to continue with nothing ticked, so
			// the dialog stays open. Position and settings below are still saved either way.
			if(this.DialogResult != DialogResult.Cancel && this.DialogResult != DialogResult.OK)
			{
				e.Cancel = true;
			}
			try
			{
				reg[REG_X] = this.Location.X;
				reg[REG_Y] = this.Location.Y;
				reg[REG_W] = this.Size.Width;
				reg[REG_H] = this.Size.Height;
				if(this.splitContainer1.Panel1Collapsed)
				{
					reg[REG_VIEW] = "List";
				}
				else
				{
					reg[REG_VIEW] = "Tree";
				}

				reg[REG_FILTER] = this.filterVarsToolStripTextBox.Text;
				reg[REG_SELECTED_VARS] = showOnlySelectedButton.Checked;
				reg[REG_USER_VARS] = showOnlyUserVarsButton.Checked;
			}
			catch( Exception ) {}
		}

		/// <summary>
		/// Builds the selection from the holders' ticks, not from list rows, so ticked variables
		/// hidden by filters are still included. Entries are deduplicated by userData.
		/// </summary>
		public List<PHXCADVarInfo> checkedVars
		{
			get
			{
				// get list of vars
				List<PHXCADVarInfo> vars = new List<PHXCADVarInfo>();
				foreach (LANVEMEXVarHolder var in this._cadVars)
				{
					if (var.check == true)
					{
						// A ticked group adds every holder whose userData starts with the group's
						// name, which can include the group entry itself.
						if (var.vi.state == LANVEMEXState.GROUP)
						{
							string groupName = var.vi.name;
							List<LANVEMEXVarHolder> groupvars = this._cadVars.FindAll( 
								delegate(LANVEMEXVarHolder test) 
								{ 
									if(test.vi.userData.StartsWith(groupName)) 
										return true; 
									else
										return false;
								});

							foreach (LANVEMEXVarHolder v in groupvars)
							{
								if (!vars.Exists(delegate(PHXCADVarInfo test) { return test.userData == v.vi.userData; }))
								{
									vars.Add(v.vi);
								}
							}
						}
						else
						{
							if (!vars.Exists(delegate(PHXCADVarInfo test) { return test.userData == var.vi.userData; }))
							{
								vars.Add(var.vi);
							}
						}
					}
				}

				return vars;				
			}
		}

		/// <summary>
		/// Linear search of the earlier selection by userData; returns null when there is no match.
		/// </summary>
		private LANVEMEXVarInfo _varExists(string userData)
		{
			foreach(LANVEMEXVarInfo v in _plugInVars)
			{
				if(v.userData == userData) return v;
			}
			return null;
		}

		/// <summary>
		/// Rebuilds the tree from scratch. Each name's part before its last dot becomes a chain of
		/// nested nodes keyed by segment text, and each variable is then attached to the node of
		/// its own prefix.
		/// </summary>
		private void _createTreeNodes()
		{
			varTree.Nodes.Clear();

			TreeNode root = varTree.Nodes.Add(_rootName);
			root.ImageKey = "_cadIcon";
			root.SelectedImageKey = "_cadIcon";

			//adding a group node for everything that has dots in the name
			List<string> groupNames = new List<string>();
			// For example, "a.b.c" yields group "a.b", so root gets child "a" with child "b". A
			// name without a dot adds no group.
			foreach(LANVEMEXVarHolder var in _cadVars)
			{
				string name = var.vi.name;
				int i = name.LastIndexOf(".");
				if(i != -1)
				{
					name = name.Substring(0, i);
					if(!groupNames.Contains(name)) groupNames.Add(name);
				}
			}

			foreach(string n in groupNames)
			{
				string[] tokens = n.Split(new char[] {'.'});
				TreeNode current = root;
				foreach(string t in tokens)
				{
					if(current.Nodes.ContainsKey(t)) current = current.Nodes[t];
					else
					{
						current = current.Nodes.Add(t, t);
						current.ImageKey = "group";
						current.SelectedImageKey = "group";
					}
				}
			}

			// Only the root and its direct children are expanded.
			root.Expand();
			foreach(TreeNode t in root.Nodes) t.Expand();

			//assign variables to a node
			foreach(LANVEMEXVarHolder var in _cadVars)
			{
				TreeNode current = root;
				string[] tokens = var.vi.name.Split(new char[] {'.'});
				for(int i = 0; i < tokens.Length - 1; i++)
				{
					current = current.Nodes[tokens[i]];
				}
				var.ownerNode = current;
			}
		}

		/// <summary>
		/// Rebuilds _items from _cadVars through the user-variable, ticked-only, tree-node and name
		/// filters, then sorts and resizes the virtual list. A variable whose checks throw is
		/// skipped.
		/// </summary>
		private void _refreshVarList()
		{
			string filter = this.filterVarsToolStripTextBox.Text.Trim();
			this._items.Clear();
			
			foreach(LANVEMEXVarHolder var in _cadVars)
			{
				PHXCADVarInfo vi = null;
				try
				{
					vi = var.vi;
					if(showOnlyUserVarsButton.Checked && !vi.userVar) continue;
					if(showOnlySelectedButton.Checked && !var.check) continue;
					// In tree view only variables owned by the selected node itself are listed,
					// not those in its child nodes.
					if(varTree.Visible && var.ownerNode != varTree.SelectedNode) continue;
					if(!_passesFilter(filter, vi.name)) continue;
					this._items.Add(_createItem(var));
				}
				catch( Exception ) {}
			}

			try
			{
				this._items.Sort(_comparer);
				// VirtualListSize is set after _items is rebuilt, because RetrieveVirtualItem
				// indexes _items directly.
				this.varList.VirtualListSize = this._items.Count;
				this.varList.Invalidate();
			}
			catch( ArgumentOutOfRangeException ) {}
			catch( NullReferenceException ) {}
		}

		/// <summary>
		/// Builds one row whose subitems follow the column order Name, Type, State, Value. In tree
		/// view the name loses its group prefix, since the tree already shows it.
		/// </summary>
		private ListViewItem _createItem(LANVEMEXVarHolder var)
		{
			PHXCADVarInfo vi = var.vi;
			string name = vi.name;
			if(varTree.Visible)
			{
				int dotIndex = name.LastIndexOf('.');
				if(dotIndex > 0) name = name.Substring(dotIndex+1);
			}
			
			ListViewItem lvi = new ListViewItem(" " + name); //add a space so the text doesn't touch the checkbox
			lvi.Tag = var;
			if(vi.isGroup) lvi.ForeColor = Color.Gray;
			else if(vi.isInput) lvi.ForeColor = Color.Green;
			else lvi.ForeColor = Color.Blue;

			if(var.check) lvi.Checked = true;
			else
			{
				lvi.Checked = true; //hack to get around the way Virtual ListViews work 
				lvi.Checked = false;
			}

			if(vi.isGroup) lvi.ImageIndex = imageList.Images.IndexOfKey("group");
			else if(vi.isInput) lvi.ImageIndex = imageList.Images.IndexOfKey("input");
			else lvi.ImageIndex = imageList.Images.IndexOfKey("output");

			lvi.SubItems.Add(vi.typeString);
			lvi.SubItems.Add(vi.stateString);

			// Doubles with 0 < |v| < 0.001 or |v| > 999999 use E3, so 1234567 shows as 1.235E+006;
			// others use N, so 12.5 shows as 12.50. The Tag always holds the N form plus units,
			// for the hover tooltip.
			if(vi.type==LANVEMEXType.DOUBLE)
			{
				try
				{
					if(vi.defaultValue == "")
						lvi.SubItems.Add("");
					else
					{
						string valueString;
						double numericValue=double.Parse(vi.defaultValue);
						if(Math.Abs(numericValue)>999999 || (Math.Abs(numericValue)<.001&&numericValue!=0))
							valueString=numericValue.ToString("E3");
						else
							valueString=numericValue.ToString("N");

						lvi.SubItems.Add(valueString + " " + vi.units).Tag = numericValue.ToString("N") + " " + vi.units;
					}
				}
				catch( Exception ) 
				{
					lvi.SubItems.Add(vi.defaultValue);
				}
			}
			else if(vi.type == LANVEMEXType.FILE)
			{
				lvi.SubItems.Add("");
			}
			else
			{
				lvi.SubItems.Add(vi.defaultValue);
			}

			return lvi;
		}

		/// <summary>
		/// Splits the filter on '*' and requires each non-empty piece to appear, case-sensitively,
		/// after the end of the previous match. "pre*len" passes "pressure.length" (match at 0,
		/// then 9), while "len*pre" fails. An empty filter or "*" passes every name.
		/// </summary>
		private bool _passesFilter(string filter, string name)
		{
			if(filter == "") return true;
			string[] tokens = filter.Split(new char[] {'*'});
			int index = 0;
			for(int i = 0; i < tokens.Length; i++)
			{
				if(tokens[i] == "") continue;
				index = name.IndexOf(tokens[i], index);
				if(index == -1) return false;
				index = index + tokens[i].Length;
			}

			return true;
		}

		/// <summary>
		/// Only value cells of double variables carry a Tag, so other cells show no tooltip text.
		/// </summary>
		private void varListView_MouseMove(object sender, MouseEventArgs e) 
		{
			ListView lv = (ListView)sender;
			Point cursor=new Point(e.X,e.Y);
			ListViewHitTestInfo hit=lv.HitTest(cursor);
			if(hit.SubItem!=null)
			{
				listViewItemToolTip.SetToolTip(lv, (string)hit.SubItem.Tag);
				listViewItemToolTip.AutoPopDelay = 1000;
			}
			else
			{
				listViewItemToolTip.SetToolTip(lv, "");	
			}
		}

		/// <summary>
		/// Clicking the current sort column reverses the order; clicking another column sorts it
		/// ascending. The header gets the form's image list, every other column loses its image,
		/// and the clicked one shows image 6 ("arrow_up.ico") for ascending or 7 ("arrow_down.ico")
		/// for reversed.
		/// </summary>
		private void varList_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			if(this._comparer.col == e.Column)
			{
				this._comparer.reverseOrder = !this._comparer.reverseOrder;
			}
			else
			{
				this._comparer.col = e.Column;
				this._comparer.reverseOrder = false;
			}
			
			IntPtr hHeader;
			hHeader=SendMessage(varList.Handle,LVM_GETHEADER,IntPtr.Zero,IntPtr.Zero);
			SendMessage(hHeader,HDM_SETIMAGELIST,IntPtr.Zero,imageList.Handle);

            HDITEM hdItem = new HDITEM();
			hdItem.mask=HDI_IMAGE | HDI_FORMAT ;

			for(int i = 0; i<varList.Columns.Count; ++i)
			{
				if(i != e.Column)
				{
					hdItem.fmt = HDF_STRING;
                    SendMessage(hHeader, HDM_SETITEM, new IntPtr(i), ref hdItem);
				}
			}

			hdItem.fmt=HDF_LEFT | HDF_BITMAP_ON_RIGHT | HDF_STRING;
			hdItem.fmt |= HDF_IMAGE;
			if(this._comparer.reverseOrder) hdItem.iImage = 7;
			else hdItem.iImage = 6;
            SendMessage(hHeader, HDM_SETITEM, new IntPtr(e.Column), ref hdItem);

			this._items.Sort(this._comparer);
			this.varList.Invalidate();
		}

		/// <summary>
		/// Group entries come before all other variables when ascending and after them when
		/// reversed. All other pairs, including rows of the same state, compare by the text of the
		/// sort column.
		/// </summary>
		class LVIComparer : IComparer<ListViewItem>
		{
			public int col;
			public bool reverseOrder;

			public LVIComparer(int column)
			{
				col=column;
			}

			public int Compare(ListViewItem x, ListViewItem y)
			{
				string xStr = x.SubItems[col].Text;
				string yStr = y.SubItems[col].Text;

				LANVEMEXVarHolder xh = (LANVEMEXVarHolder)x.Tag;
				LANVEMEXVarHolder yh = (LANVEMEXVarHolder)y.Tag;
				if(xh.vi.state != yh.vi.state)
				{
					if(xh.vi.state == LANVEMEXState.GROUP) 
					{
						if(reverseOrder) return 1;
						return -1;
					}
					else if(yh.vi.state == LANVEMEXState.GROUP)
					{
						if(reverseOrder) return -1;
						return 1;
					}
				}

				if(reverseOrder) return String.Compare(yStr, xStr);
				return String.Compare(xStr, yStr);

			}
		}

		private void varList_ClientSizeChanged(object sender, EventArgs e) 
		{
			_resizeCols();
		}

		private void varList_Resize(object sender, EventArgs e)
		{
			_resizeCols();
		}

		private void varList_ColumnWidthChanging(object sender, ColumnWidthChangingEventArgs e) 
		{
		}

		private void varList_ColumnWidthChanged(object sender, ColumnWidthChangedEventArgs e) 
		{
		}

		/// <summary>
		/// The Name column takes whatever width the other three leave, but never less than 200.
		/// With a 600-pixel client area and columns of 75, 75 and 135 it gets 314; with 400 it gets
		/// 199.
		/// </summary>
		private void _resizeCols()
		{
			const int min=200;
			int totalWidth=varList.ClientSize.Width;

			totalWidth-=varList.Columns[1].Width;
			totalWidth-=varList.Columns[2].Width;
			totalWidth-=varList.Columns[3].Width;
			if(totalWidth<min)
				totalWidth=min;

			varList.Columns[0].Width=totalWidth-1;
		}

		/// <summary>
		/// The ListView asks for indexes 0 to VirtualListSize-1, so _items and VirtualListSize must
		/// change together.
		/// </summary>
		private void varList_RetrieveVirtualItem(object sender, RetrieveVirtualItemEventArgs e)
		{
			e.Item = this._items[e.ItemIndex];
		}

		private void requestRefreshEvent(object sender, EventArgs e)
		{
			_refreshVarList();
		}

		/// <summary>
		/// okButton's DialogResult property is OK, so with at least one variable ticked the form
		/// closes as OK. With none ticked, the user's Yes or No decides whether FormClosing lets it
		/// close.
		/// </summary>
		private void okButton_Click(object sender, EventArgs e) 
		{
			if (this.checkedVars.Count == 0)
			{
				if (MessageBox.Show(Melnoro.Resources.PHXCADStrings.QUERY_VARIABLE_DIALOG , Melnoro.Resources.PHXCADStrings.WARNING, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
				{
					this.DialogResult = DialogResult.OK;
				}
				else
				{
					this.DialogResult = DialogResult.No;
				}
			}

			this.Close();
		}

		private void cancelButton_Click(object sender, EventArgs e) 
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		/// <summary>
		/// Only rows now listed are ticked; variables hidden by filters keep their state. The
		/// refresh rebuilds the rows so they show the new ticks.
		/// </summary>
		private void selectAllButton_Click(object sender, EventArgs e) 
		{
			foreach(ListViewItem lvi in this._items)
			{
				((LANVEMEXVarHolder)(lvi.Tag)).check = true;
			}
			this._refreshVarList();
		}

		private void deselectAllButton_Click(object sender, EventArgs e) 
		{
			foreach(ListViewItem li in this._items)
			{
				((LANVEMEXVarHolder)(li.Tag)).check = false;
			}
			this._refreshVarList();
		}

		private void treeViewToolStripButton_Click(object sender, EventArgs e)
		{
			this.treeViewToolStripButton.Checked = true;
			this.listViewToolStripButton.Checked = false;
			this.splitContainer1.Panel1Collapsed = false;
			_refreshVarList();
		}

		private void listViewToolStripButton_Click(object sender, EventArgs e)
		{
			this.treeViewToolStripButton.Checked = false;
			this.listViewToolStripButton.Checked = true;
			this.splitContainer1.Panel1Collapsed = true;
			_refreshVarList();
		}

		private void showHideMenuItem_Click(object sender, EventArgs e)
		{
			_cadSession.visible = !_cadSession.visible;
			this.showHideMenuItem.Checked = _cadSession.visible;
		}

		/// <summary>
		/// A click anywhere on a row toggles its tick and copies it to the holder.
		/// </summary>
		private void varList_MouseClick(object sender, MouseEventArgs e)
		{
			ListViewItem item = this.varList.GetItemAt(e.X, e.Y);
			if(item == null) return;
			item.Checked = !item.Checked;
			this.varList.Invalidate(item.Bounds);

			LANVEMEXVarHolder vh = (LANVEMEXVarHolder)item.Tag;
			if(vh.vi.isGroup) item.ForeColor = Color.Gray;
			else if(vh.vi.isInput) item.ForeColor = Color.Green;
			else item.ForeColor = Color.Blue;

			vh.check = item.Checked;
			// Checking a group sets the same state on every variable whose name starts with the
			// group's name followed by a dot.
			if(vh.vi.state == LANVEMEXState.GROUP)
			{
				List<LANVEMEXVarHolder> vars = _cadVars.FindAll(
					delegate(LANVEMEXVarHolder var)
					{
						if(var.vi != vh.vi && var.vi.name.StartsWith(vh.vi.name + ".")) return true;
						return false;
					}
				);

				foreach(LANVEMEXVarHolder v in vars)
				{
					v.check = item.Checked;
				}
			}
		}

		/// <summary>
		/// Copies the row's tick back to the holder after a double-click, keeping the two in step.
		/// </summary>
		private void varList_MouseDoubleClick(object sender, MouseEventArgs e)
		{
			ListViewItem item = this.varList.GetItemAt(e.X, e.Y);
			if(item == null) return;

			varList.Invalidate(item.Bounds);//although not checked (that should happen earlier with mouse click)
			((LANVEMEXVarHolder)item.Tag).check = item.Checked;
		}

		private void helpButton_Click(object sender, EventArgs e)
		{
			string helpfile = LANVEMEXPlugInUtilities.getAssemblyPath(_cadSession.getCADToolAssembly()) + @"\plugin.chm";
			Process.Start(helpfile);
		}

		/// <summary>
		/// A failure is returned as the Result rather than thrown, so the completion handler tells
		/// the outcomes apart by the Result's type.
		/// </summary>
		private void queryCADWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			Exception ex;
			try
			{
				e.Result = _cadSession.listVars();
			}
			catch( Exception except )
			{
				ex = except;
				e.Result = ex;
			}
		}

		/// <summary>
		/// On failure the user sees the error and its inner cause, queryException is set, and
		/// _cadVars stays empty. The tree is built either way, leaving just the root after an
		/// error.
		/// </summary>
		private void queryCADWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			Exception ex;
			if( e.Result is Exception )
			{
				ex = (Exception)e.Result;
				PHXCADStrings cadStr = new PHXCADStrings( _cadSession.toolName );
				string caption = cadStr.form(Melnoro.Resources.PHXCADStrings.ERR_PLUGIN_TITLE);
				string message = Melnoro.Resources.PHXCADStrings.ERR_DISPLAY_VAR + Melnoro.Resources.PHXCADStrings.REASON + " " + ((Exception)e.Result).Message;
				if(ex.InnerException != null)
					message = message + Melnoro.Resources.PHXCADStrings.CAUSE + " " + ex.InnerException.Message;
				MessageBoxButtons buttons = MessageBoxButtons.OK;
				MessageBox.Show(message, caption, buttons );
				queryException = (Exception)e.Result;
			}
			else
			{
				foreach( PHXCADVarInfo v in (List<PHXCADVarInfo>)e.Result )
				{
					LANVEMEXVarHolder tmp = new LANVEMEXVarHolder();
					// Look for special duplicate names
					int i = v.name.LastIndexOf('.');
					if(i > 0)
					{
						string origName = v.name.Substring(i+1);
						string group = v.name.Substring(0,i);
						v.name = group + "." + _names.replace(origName);
					}
					else
					{
						v.name = _names.replace(v.name);
					}

					tmp.vi = v;
					LANVEMEXVarInfo existing = _varExists(v.userData);
					// Variables already in the earlier selection start ticked and keep the name
					// they had there.
					if(existing != null) 
					{
						tmp.check = true;
						v.name = existing.name;
					}
					_cadVars.Add(tmp);
				}
			}
			
			_createTreeNodes();
		}

		private void varList_ItemChecked(object sender, ItemCheckedEventArgs e)
		{

		}

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		/// not be able to load this method if it was changed manually.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.TreeNode treeNode1 = new System.Windows.Forms.TreeNode("ComponentNode");
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PHXCADSelectVarsForm));
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.varTree = new System.Windows.Forms.TreeView();
			this.imageList = new System.Windows.Forms.ImageList(this.components);
			this.varList = new System.Windows.Forms.ListView();
			this.varName = new System.Windows.Forms.ColumnHeader();
			this.varType = new System.Windows.Forms.ColumnHeader();
			this.varState = new System.Windows.Forms.ColumnHeader();
			this.varValue = new System.Windows.Forms.ColumnHeader();
			this.autoVarToolStrip = new System.Windows.Forms.ToolStrip();
			this.treeViewToolStripButton = new System.Windows.Forms.ToolStripButton();
			this.listViewToolStripButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.showHideMenuItem = new System.Windows.Forms.ToolStripButton();
			this.showHideSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
			this.filterVarsToolStripTextBox = new System.Windows.Forms.ToolStripTextBox();
			this.showOnlySelectedButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.showOnlyUserVarsButton = new System.Windows.Forms.ToolStripButton();
			this.selectAllButton = new System.Windows.Forms.Button();
			this.deselectAllButton = new System.Windows.Forms.Button();
			this.okButton = new System.Windows.Forms.Button();
			this.cancelButton = new System.Windows.Forms.Button();
			this.helpButton = new System.Windows.Forms.Button();
			this.listViewItemToolTip = new System.Windows.Forms.ToolTip(this.components);
			this.queryCADWorker = new System.ComponentModel.BackgroundWorker();
			this.helpProvider = new System.Windows.Forms.HelpProvider();
			this.groupBox1.SuspendLayout();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			this.autoVarToolStrip.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.groupBox1.Controls.Add(this.splitContainer1);
			this.groupBox1.Controls.Add(this.autoVarToolStrip);
			this.groupBox1.Location = new System.Drawing.Point(11, 11);
			this.groupBox1.Margin = new System.Windows.Forms.Padding(2);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Padding = new System.Windows.Forms.Padding(10);
			this.groupBox1.Size = new System.Drawing.Size(775, 386);
			this.groupBox1.TabIndex = 0;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Variables";
			// 
			// splitContainer1
			// 
			this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
			this.splitContainer1.Location = new System.Drawing.Point(12, 50);
			this.splitContainer1.Margin = new System.Windows.Forms.Padding(2);
			this.splitContainer1.Name = "splitContainer1";
			// 
			// splitContainer1.Panel1
			// 
			this.splitContainer1.Panel1.AutoScroll = true;
			this.splitContainer1.Panel1.Controls.Add(this.varTree);
			this.splitContainer1.Panel1MinSize = 0;
			// 
			// splitContainer1.Panel2
			// 
			this.splitContainer1.Panel2.AutoScroll = true;
			this.splitContainer1.Panel2.Controls.Add(this.varList);
			this.splitContainer1.Size = new System.Drawing.Size(751, 324);
			this.splitContainer1.SplitterDistance = 246;
			this.splitContainer1.SplitterWidth = 3;
			this.splitContainer1.TabIndex = 5;
			// 
			// varTree
			// 
			this.varTree.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.varTree.HideSelection = false;
			this.varTree.ImageIndex = 0;
			this.varTree.ImageList = this.imageList;
			this.varTree.Indent = 19;
			this.varTree.Location = new System.Drawing.Point(2, 2);
			this.varTree.Name = "varTree";
			treeNode1.ImageIndex = 3;
			treeNode1.Name = "Node0";
			treeNode1.SelectedImageKey = "component.png";
			treeNode1.Text = "ComponentNode";
			this.varTree.Nodes.AddRange(new System.Windows.Forms.TreeNode[] {
            treeNode1});
			this.varTree.SelectedImageIndex = 2;
			this.varTree.ShowRootLines = false;
			this.varTree.Size = new System.Drawing.Size(241, 320);
			this.varTree.TabIndex = 1;
			this.varTree.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.requestRefreshEvent);
			// 
			// imageList
			// 
			this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
			this.imageList.TransparentColor = System.Drawing.Color.Transparent;
			this.imageList.Images.SetKeyName(0, "input");
			this.imageList.Images.SetKeyName(1, "output");
			this.imageList.Images.SetKeyName(2, "component");
			this.imageList.Images.SetKeyName(3, "checked");
			this.imageList.Images.SetKeyName(4, "unchecked");
			this.imageList.Images.SetKeyName(5, "group");
			this.imageList.Images.SetKeyName(6, "arrow_up.ico");
			this.imageList.Images.SetKeyName(7, "arrow_down.ico");
			// 
			// varList
			// 
			this.varList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.varList.CheckBoxes = true;
			this.varList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.varName,
            this.varType,
            this.varState,
            this.varValue});
			this.varList.FullRowSelect = true;
			this.varList.GridLines = true;
			this.varList.Location = new System.Drawing.Point(3, 2);
			this.varList.MultiSelect = false;
			this.varList.Name = "varList";
			this.varList.Size = new System.Drawing.Size(497, 319);
			this.varList.SmallImageList = this.imageList;
			this.varList.TabIndex = 2;
			this.varList.UseCompatibleStateImageBehavior = false;
			this.varList.View = System.Windows.Forms.View.Details;
			this.varList.VirtualMode = true;
			this.varList.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.varList_MouseDoubleClick);
			this.varList.ClientSizeChanged += new System.EventHandler(this.varList_ClientSizeChanged);
			this.varList.Resize += new System.EventHandler(this.varList_Resize);
			this.varList.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.varList_ItemChecked);
			this.varList.MouseClick += new System.Windows.Forms.MouseEventHandler(this.varList_MouseClick);
			this.varList.ColumnWidthChanged += new System.Windows.Forms.ColumnWidthChangedEventHandler(this.varList_ColumnWidthChanged);
			this.varList.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.varList_ColumnClick);
			this.varList.RetrieveVirtualItem += new System.Windows.Forms.RetrieveVirtualItemEventHandler(this.varList_RetrieveVirtualItem);
			this.varList.ColumnWidthChanging += new System.Windows.Forms.ColumnWidthChangingEventHandler(this.varList_ColumnWidthChanging);
			// 
			// varName
			// 
			this.varName.Text = "Name";
			this.varName.Width = 200;
			// 
			// varType
			// 
			this.varType.Text = "Type";
			this.varType.Width = 75;
			// 
			// varState
			// 
			this.varState.Text = "State";
			this.varState.Width = 75;
			// 
			// varValue
			// 
			this.varValue.Text = "Value";
			this.varValue.Width = 135;
			// 
			// autoVarToolStrip
			// 
			this.autoVarToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.autoVarToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.treeViewToolStripButton,
            this.listViewToolStripButton,
            this.toolStripSeparator1,
            this.showHideMenuItem,
            this.showHideSeparator,
            this.toolStripLabel1,
            this.filterVarsToolStripTextBox,
            this.showOnlySelectedButton,
            this.toolStripSeparator2,
            this.showOnlyUserVarsButton});
			this.autoVarToolStrip.Location = new System.Drawing.Point(10, 23);
			this.autoVarToolStrip.Name = "autoVarToolStrip";
			this.autoVarToolStrip.Padding = new System.Windows.Forms.Padding(4, 0, 1, 0);
			this.autoVarToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
			this.autoVarToolStrip.Size = new System.Drawing.Size(755, 25);
			this.autoVarToolStrip.TabIndex = 3;
			this.autoVarToolStrip.Text = "toolStrip1";
			// 
			// treeViewToolStripButton
			// 
			this.treeViewToolStripButton.Checked = true;
			this.treeViewToolStripButton.CheckState = System.Windows.Forms.CheckState.Checked;
			this.treeViewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.treeViewToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("treeViewToolStripButton.Image")));
			this.treeViewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.treeViewToolStripButton.Name = "treeViewToolStripButton";
			this.treeViewToolStripButton.Size = new System.Drawing.Size(23, 22);
			this.treeViewToolStripButton.Text = "Tree View";
			this.treeViewToolStripButton.Click += new System.EventHandler(this.treeViewToolStripButton_Click);
			// 
			// listViewToolStripButton
			// 
			this.listViewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.listViewToolStripButton.Image = ((System.Drawing.Image)(resources.GetObject("listViewToolStripButton.Image")));
			this.listViewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.listViewToolStripButton.Name = "listViewToolStripButton";
			this.listViewToolStripButton.Size = new System.Drawing.Size(23, 22);
			this.listViewToolStripButton.Text = "List View";
			this.listViewToolStripButton.Click += new System.EventHandler(this.listViewToolStripButton_Click);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
			// 
			// showHideMenuItem
			// 
			this.showHideMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.showHideMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("showHideMenuItem.Image")));
			this.showHideMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.showHideMenuItem.Name = "showHideMenuItem";
			this.showHideMenuItem.Size = new System.Drawing.Size(23, 22);
			this.showHideMenuItem.ToolTipText = "Show/Hide";
			this.showHideMenuItem.Click += new System.EventHandler(this.showHideMenuItem_Click);
			// 
			// showHideSeparator
			// 
			this.showHideSeparator.Name = "showHideSeparator";
			this.showHideSeparator.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripLabel1
			// 
			this.toolStripLabel1.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.toolStripLabel1.Name = "toolStripLabel1";
			this.toolStripLabel1.Size = new System.Drawing.Size(32, 22);
			this.toolStripLabel1.Text = "Filter:";
			// 
			// filterVarsToolStripTextBox
			// 
			this.filterVarsToolStripTextBox.Name = "filterVarsToolStripTextBox";
			this.filterVarsToolStripTextBox.Size = new System.Drawing.Size(170, 25);
			this.filterVarsToolStripTextBox.TextChanged += new System.EventHandler(this.requestRefreshEvent);
			// 
			// showOnlySelectedButton
			// 
			this.showOnlySelectedButton.CheckOnClick = true;
            this.showOnlySelectedButton.Image = ((System.Drawing.Image)(resources.GetObject("showOnlySelectedButton.Image")));
			this.showOnlySelectedButton.Name = "showOnlySelectedButton";
			this.showOnlySelectedButton.Size = new System.Drawing.Size(165, 22);
			this.showOnlySelectedButton.Text = "Show only selected variables";
			this.showOnlySelectedButton.Click += new System.EventHandler(this.requestRefreshEvent);
			// 
			// toolStripSeparator2
			// 
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
			// 
			// showOnlyUserVarsButton
			// 
			this.showOnlyUserVarsButton.CheckOnClick = true;
            this.showOnlyUserVarsButton.Image = ((System.Drawing.Image)(resources.GetObject("showOnlyUserVarsButton.Image")));
			this.showOnlyUserVarsButton.Name = "showOnlyUserVarsButton";
			this.showOnlyUserVarsButton.Size = new System.Drawing.Size(147, 22);
			this.showOnlyUserVarsButton.Text = "Show only User Variables";
			this.showOnlyUserVarsButton.ToolTipText = "Show only User Variables";
			this.showOnlyUserVarsButton.CheckedChanged += new System.EventHandler(this.requestRefreshEvent);
			// 
			// selectAllButton
			// 
			this.selectAllButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.selectAllButton.Location = new System.Drawing.Point(11, 403);
			this.selectAllButton.Margin = new System.Windows.Forms.Padding(2);
			this.selectAllButton.Name = "selectAllButton";
			this.selectAllButton.Size = new System.Drawing.Size(82, 23);
			this.selectAllButton.TabIndex = 1;
			this.selectAllButton.Text = "Select All";
			this.selectAllButton.UseVisualStyleBackColor = true;
			this.selectAllButton.Click += new System.EventHandler(this.selectAllButton_Click);
			// 
			// deselectAllButton
			// 
			this.deselectAllButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.deselectAllButton.AutoSize = true;
			this.deselectAllButton.Location = new System.Drawing.Point(98, 403);
			this.deselectAllButton.Margin = new System.Windows.Forms.Padding(2);
			this.deselectAllButton.Name = "deselectAllButton";
			this.deselectAllButton.Size = new System.Drawing.Size(82, 23);
			this.deselectAllButton.TabIndex = 2;
			this.deselectAllButton.Text = "De-Select All";
			this.deselectAllButton.UseVisualStyleBackColor = true;
			this.deselectAllButton.Click += new System.EventHandler(this.deselectAllButton_Click);
			// 
			// okButton
			// 
			this.okButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.okButton.Location = new System.Drawing.Point(555, 403);
			this.okButton.Margin = new System.Windows.Forms.Padding(2);
			this.okButton.Name = "okButton";
			this.okButton.Size = new System.Drawing.Size(75, 23);
			this.okButton.TabIndex = 3;
			this.okButton.Text = "OK";
			this.okButton.UseVisualStyleBackColor = true;
			this.okButton.Click += new System.EventHandler(this.okButton_Click);
			// 
			// cancelButton
			// 
			this.cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancelButton.Location = new System.Drawing.Point(634, 403);
			this.cancelButton.Margin = new System.Windows.Forms.Padding(2);
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.Size = new System.Drawing.Size(75, 23);
			this.cancelButton.TabIndex = 4;
			this.cancelButton.Text = "Cancel";
			this.cancelButton.UseVisualStyleBackColor = true;
			this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
			// 
			// helpButton
			// 
			this.helpButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.helpButton.Location = new System.Drawing.Point(713, 403);
			this.helpButton.Margin = new System.Windows.Forms.Padding(2);
			this.helpButton.Name = "helpButton";
			this.helpButton.Size = new System.Drawing.Size(75, 23);
			this.helpButton.TabIndex = 5;
			this.helpButton.Text = "Help...";
			this.helpButton.UseVisualStyleBackColor = true;
			this.helpButton.Click += new System.EventHandler(this.helpButton_Click);
			// 
			// queryCADWorker
			// 
			this.queryCADWorker.DoWork += new System.ComponentModel.DoWorkEventHandler(this.queryCADWorker_DoWork);
			this.queryCADWorker.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.queryCADWorker_RunWorkerCompleted);
			// 
			// PHXCADSelectVarsForm
			// 
			this.AcceptButton = this.okButton;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.cancelButton;
			this.ClientSize = new System.Drawing.Size(797, 435);
			this.Controls.Add(this.helpButton);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.okButton);
			this.Controls.Add(this.deselectAllButton);
			this.Controls.Add(this.selectAllButton);
			this.Controls.Add(this.groupBox1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Margin = new System.Windows.Forms.Padding(2);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(600, 398);
			this.Name = "PHXCADSelectVarsForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Select Variables to Include in Your Model";
			this.Load += new System.EventHandler(this.PHXCADSelectVarsForm_Load);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PHXCADSelectVarsForm_FormClosing);
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel2.ResumeLayout(false);
			this.splitContainer1.ResumeLayout(false);
			this.autoVarToolStrip.ResumeLayout(false);
			this.autoVarToolStrip.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Value names in the tool's plug-in registry; the load handler reads all but REG_FILTER,
		/// and the closing handler writes all eight.
		/// </summary>
		const string REG_X="SelectVarsX";
		const string REG_Y="SelectVarsY";
		const string REG_W="SelectVarsW";
		const string REG_H="SelectVarsH";
		const string REG_VIEW="SelectVarsView";
		const string REG_FILTER="SelectVarsFilter";
		const string REG_SELECTED_VARS="SelectVarsSelectedVars";
		const string REG_USER_VARS="SelectVarsUserVars";

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Button selectAllButton;
		private System.Windows.Forms.Button deselectAllButton;
		private System.Windows.Forms.Button okButton;
		private System.Windows.Forms.Button cancelButton;
		private System.Windows.Forms.ImageList imageList;
		private System.Windows.Forms.ToolStrip autoVarToolStrip;
		private System.Windows.Forms.ToolStripButton treeViewToolStripButton;
		private System.Windows.Forms.ToolStripButton listViewToolStripButton;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripLabel toolStripLabel1;
		private System.Windows.Forms.ToolStripTextBox filterVarsToolStripTextBox;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		private System.Windows.Forms.Button helpButton;
		private System.Windows.Forms.ToolTip listViewItemToolTip;
		private System.Windows.Forms.SplitContainer splitContainer1;
		private System.Windows.Forms.TreeView varTree;
		private System.Windows.Forms.ListView varList;
		private System.Windows.Forms.ColumnHeader varName;
		private System.Windows.Forms.ColumnHeader varType;
		private System.Windows.Forms.ColumnHeader varState;
		private System.Windows.Forms.ColumnHeader varValue;
		private System.Windows.Forms.ToolStripButton showOnlyUserVarsButton;
		private System.Windows.Forms.ToolStripButton showOnlySelectedButton;
		private System.ComponentModel.BackgroundWorker queryCADWorker;
		private System.Windows.Forms.ToolStripButton showHideMenuItem;
		private System.Windows.Forms.ToolStripSeparator showHideSeparator;
		private System.Windows.Forms.HelpProvider helpProvider;

		/// <summary>
		/// Pairs a variable with its tick state and owning tree node. List rows refer to holders
		/// through Tag, so ticks outlive row rebuilds.
		/// </summary>
		class LANVEMEXVarHolder
		{
			public PHXCADVarInfo vi;
			public bool check;
			public TreeNode ownerNode;
		}
	}
}
