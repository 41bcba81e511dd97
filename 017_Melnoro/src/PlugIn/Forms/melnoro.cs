using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Melnoro.PlugIn.Forms {
	public class LANVEMEXVarsCtl : System.Windows.Forms.UserControl {
		private LANVEMEXAddVarCtl _addVarCtl;
		private bool _clickToAdd = true;
		private bool _expanded;
		private Cursor _expandCursor;
		private Cursor _collapseCursor;
		public LANVEMEXVarsCtl() {
			// This call is required by the Windows Form Designer.
			InitializeComponent();

			// Initialize state and focus variables.
			addClickNode(tree.Nodes[0]);
			props.varInfo = null;

			// Create our custom cursors for the divider area.
			Assembly assembly = Assembly.GetExecutingAssembly();
			string name = "Melnoro.PlugIn.Forms.expandCursor.cur";
			// Resource names must match the embedded names, including the namespace prefix.
			_expandCursor = new Cursor(assembly.GetManifestResourceStream(name));
			name = "Melnoro.PlugIn.Forms.collapseCursor.cur";
			_collapseCursor = new Cursor(assembly.GetManifestResourceStream(name));
			divider.Cursor = _expandCursor;
		}
		#region NAME CUSTOMIZATIONS
		/// <summary>
		/// Use this property to prevent "click to add" from being added as a node.
		/// </summary>
		public bool clickToAdd {
			get {
				return _clickToAdd;
			}
			set {
				_clickToAdd = value;
			}
		}
		private const string CLICK_MSG = "<click to add...>";
		private TreeNode addClickNode(TreeNode parent) {
			// When clickToAdd is off, no placeholder is added and null is returned.
			if( clickToAdd ) {
				TreeNode tn = new TreeNode(CLICK_MSG);
				tn.ForeColor = Color.LightGray;
				parent.Nodes.Add(tn);
				// This operation needs to happen last.
				parent.Expand();
				return tn;
			}
			else {
				return null;
			}
		}

		/// <summary>
		/// The name of the root component/block node.
		/// </summary>
		public String componentName {
			get {
				return tree.Nodes[0].Text;
			}
			set {
				tree.Nodes[0].Text = value;
			}
		}

		/// <summary>
		/// Expand the tree.
		/// </summary>
		public void expandTree( int level ) {
			// Levels other than 1 to 3 do nothing.
			if( level == 1 ) {
				foreach( TreeNode tn in tree.Nodes ) {
					tn.Expand();
				}
			}
			else if( level == 2 ) {
				foreach( TreeNode tn in tree.Nodes ) {
					tn.Expand();
					foreach( TreeNode tnc in tn.Nodes ) {
						tnc.Expand();
					}
				}
			}
			else if( level == 3 ) {
				foreach( TreeNode tn in tree.Nodes ) {
					tn.Expand();
					foreach( TreeNode tnc in tn.Nodes ) {
						tnc.Expand();
						foreach( TreeNode tncc in tnc.Nodes ) {
							tncc.Expand();
						}
					}
				}
			}
		}
		/// <summary>
		/// Return the variables in this control.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public List<LANVEMEXVarInfo> vars {
			get {
				List<LANVEMEXVarInfo> v = new List<LANVEMEXVarInfo>();
				_listVars(tree.Nodes[0], v);
				return v;
			}
			set {
				removeAllVars();
				foreach( LANVEMEXVarInfo vi in value ) {
					// Cloned because addVar shortens vi.name, so the caller's objects stay
					// unchanged.
					addVar(vi.clone());
				}
				expandTree(2);
			}
		}
		/// <summary>
		/// The node's own Text is used, but ancestors contribute their Name. For example, "b" under
		/// "a" gives "a.b". The root gives null.
		/// </summary>
		public String getGroupName(TreeNode tn) {
			String group = null;
			if( tn.Level > 0 /* root */ ) {
				TreeNode n = tn;
				group = n.Text;
				n = n.Parent;
				while( n.Level > 0 ) {
					group = n.Name + "." + group;
					n = n.Parent;
				}
			}
			return group;
		}
		/// <summary>
		/// Group nodes carry a LANVEMEXVarInfo too, so they are listed with their own path. Placeholders
		/// have a null Tag and are skipped.
		/// </summary>
		private void _listVars(TreeNode parent, List<LANVEMEXVarInfo> v) {
			String group = getGroupName(parent);
			foreach( TreeNode tn in parent.Nodes ) {
				LANVEMEXVarInfo i;
				if( tn.Tag != null ) {
					i = (LANVEMEXVarInfo)tn.Tag;
					i = i.clone();
					if( group != "" && group != null ) {
						i.name = group + "." + i.name;
					}
					v.Add(i);
				}
				_listVars(tn, v);
			}
		}
		#endregion
		#region EVENT HANDLING
		private void tree_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e) {
			// A null Tag marks the placeholder. The root's Tag is the string "root", so it comes
			// through the else branch.
			if( e.Node.Tag == null ) {
				_createAddVarCtl(e.Node);
			}
			else {
				LANVEMEXVarInfo vi = null;
				// The root is excluded before the cast because its Tag is not a LANVEMEXVarInfo.
				if( e.Node != e.Node.TreeView.Nodes[0] /* root */ ) {
					vi = (LANVEMEXVarInfo)e.Node.Tag;
				}
				props.varInfo = vi;
				LANVEMEXVarInfoEventArgs evt = new LANVEMEXVarInfoEventArgs();
				evt.varInfo = vi;
				evt.action = LANVEMEXVarInfoAction.SELECTED;
				evt.item = LANVEMEXVarInfoItem.NONE;
				_fireVarInfoEvent(evt);
			}
		}
		private void _createAddVarCtl(TreeNode node) {
			LANVEMEXAddVarCtl avc = new LANVEMEXAddVarCtl(this, node);

			// Format the size of this new control.
			Rectangle rect = new Rectangle(node.Bounds.Location, node.Bounds.Size);
			// Resize it so that it looks nice in the tree view.
			rect.Width = tree.Width - node.Bounds.Left - tree.Margin.Right - 2;
			rect.Height = avc.Height + 1;

			// Add the control to the tree view.
			tree.Controls.Add(avc);
			avc.Bounds = rect;

			// Allow focus.
			_addVarCtl = avc;
			// Focus is given on a later 10 ms tick, not inside AfterSelect. The tick handler turns
			// the timer off, so it fires once.
			focusTimer.Enabled = true;
		}
		private void focusTimer_Tick(object sender, System.EventArgs e) {
			if( _addVarCtl != null ) {
				_addVarCtl.focus();
				focusTimer.Enabled = false;
			}
		}
		private void tree_BeforeLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e) {
		}
		protected override void OnLayout(System.Windows.Forms.LayoutEventArgs e) {
			base.OnLayout(e);
			// Resize our objects.
			tree.Width = this.Width - tree.Margin.Right - tree.Margin.Left;
			props.Width = this.Width - props.Margin.Right - props.Margin.Left;
			divider.Width = this.Width - divider.Margin.Right - divider.Margin.Left;
		}
		// NOTE: For an unknown reason the divider anchors were getting screwed up.
		private void _preserveAnchor(Control ctl) {
			ctl.Tag = ctl.Anchor;
			ctl.Anchor = AnchorStyles.Top;
		}
		private void _restoreAnchor(Control ctl) {
			ctl.Anchor = (AnchorStyles)ctl.Tag;
		}
		public bool dividerExpand {
			get {
				return _expanded;
			}
			set {
				// Sets the inverse so the toggle below flips it back to the requested value. Every
				// assignment runs the toggle, so the parent form's height changes by
				// props.moreHeight even when the value is the same as before.
				_expanded = !value;
				// This call expands or collapses the panes.
				divider_MouseClick(this, null);
			}
		}
		private void divider_MouseClick(object sender, System.Windows.Forms.MouseEventArgs e) {
			// The three controls are pinned to Top while the parent form is resized, then their
			// anchors are put back. Their Tag holds the saved anchor in between, so Tag on tree,
			// props and divider must not carry other data.
			_preserveAnchor(tree);
			_preserveAnchor(props);
			_preserveAnchor(divider);
			if( _expanded ) {
				_expanded = false;
				props.showAll = false;
				divider.Cursor = _expandCursor;
				if( this.ParentForm != null ) {
					this.ParentForm.Height -= props.moreHeight;
				}
			}
			else {
				_expanded = true;
				props.showAll = true;
				divider.Cursor = _collapseCursor;
				if( this.ParentForm != null ) {
					this.ParentForm.Height += props.moreHeight;
				}
			}
			_restoreAnchor(tree);
			_restoreAnchor(props);
			_restoreAnchor(divider);
			divider.Invalidate();
		}
		private void divider_Resize(object sender, System.EventArgs e) {
			divider.Invalidate();
		}
		private void divider_Paint(object sender, System.Windows.Forms.PaintEventArgs e) {
			// We just repaint the whole divider because it is not that complicated.
			Graphics g = e.Graphics;
			// Poor man's way of calculating the font size.
			int fsize = (int)(this.Font.Size * 0.85);
			using( Font sfont = new Font(this.Font.Name, fsize, FontStyle.Regular, GraphicsUnit.Point) ) {
				string txt;
				if( _expanded ) {
					txt = "Less Properties";
				}
				else {
					txt = "More Properties";
				}
				// Spacing in between the three rectangles
				float p = 3.0f;
				// Calculate the string width.
				float swidth = g.MeasureString(txt, sfont).Width;
				// Make the text a box, with the same width/height, with the right slash for more.
				float meh = divider.Height - 3;
				// This is the space left for stripes after three gaps, the text and the arrow box.
				// With width 348, height 10 (meh 7) and a text width of 80: 348 - 12 - 80 - 7 =
				// 249.
				float diffw = divider.Width - 4 * p - swidth - meh;
				RectangleF r1 = new RectangleF(p, 0, diffw, divider.Height);
				RectangleF r2 = new RectangleF(r1.Right + p, 0, swidth, divider.Height);
				RectangleF r3 = new RectangleF(r2.Right + p / 2, 0.5f, meh, divider.Height - 0.5f);
				// First draw the striped area
				Pen p1 = new Pen(SystemColors.ControlLightLight);
				Pen p2 = new Pen(SystemColors.ControlDark);
				// Lines at y 1, 3, 5 and 7 fit inside the 10 px divider height.
				g.DrawLine(p1, 1, 1, r1.Right, 1);
				g.DrawLine(p2, 1, 3, r1.Right, 3);
				g.DrawLine(p1, 1, 5, r1.Right, 5);
				g.DrawLine(p2, 1, 7, r1.Right, 7);
				// Draw the string
				StringFormat format = new StringFormat();
				format.Alignment = StringAlignment.Center;
				format.LineAlignment = StringAlignment.Center;
				// Write the string.
				e.Graphics.DrawString(txt, sfont, Brushes.Blue, r2, format);
				// Create the arrow point(s).
				PointF[] pf = new PointF[3];
				// What fraction of the whole should be empty.
				float empty = (float)((divider.Height - meh) / 1.5);
				if( _expanded ) {
					pf[0] = new PointF((float)(r3.Left + r3.Width / 2.0), empty);
					pf[1] = new PointF(r3.Left, r3.Bottom - empty);
					pf[2] = new PointF(r3.Right, r3.Bottom - empty);
				}
				else {
					pf[0] = new PointF((float)(r3.Left + r3.Width / 2.0), r3.Bottom - empty);
					pf[1] = new PointF(r3.Left, empty);
					pf[2] = new PointF(r3.Right, empty);
				}
				// Set anti-aliasing true.
				SmoothingMode sm = g.SmoothingMode;
				g.SmoothingMode = SmoothingMode.AntiAlias;
				// Fill the arrow point(s).
				g.FillPolygon(Brushes.Black, pf, FillMode.Alternate);
				// Reset the anti-aliasing back to the original state.
				g.SmoothingMode = sm;
			}
		}
		#endregion
		#region PROPS AND TREE OPERATIONS
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public LANVEMEXVarInfo selectedVarInfo {
			get {
				if( tree.SelectedNode == null ) {
					return null;
				}
				if( tree.SelectedNode == tree.Nodes[0] /* root */ ) {
					return null;
				}
				else {
					return (LANVEMEXVarInfo)tree.SelectedNode.Tag;
				}
			}
			set {
				TreeNode tn = _findNode(value);
				tree.SelectedNode = tn;
				if( tn == null ) {
					props.varInfo = null;
				}
				else {
					props.varInfo = value;
				}
			}
		}

		/// <summary>
		/// Remove all variable info nodes from the tree.
		/// </summary>
		public void removeAllVars() {
			// The placeholder is re-added so later inserts at Count-1 still land before it.
			TreeNode n = tree.Nodes[0];
			n.Nodes.Clear();
			addClickNode(n);
		}

		/// <summary>
		/// Remove a LANVEMEXVarInfo node from the tree.
		/// </summary>
		public void removeVar(LANVEMEXVarInfo vi) {
			TreeNode tn = _findNode(vi);
			if( tn == null ) {
				return;
			}
			while( tn != tree.Nodes[0] /* root */ ) {
				TreeNode tnp = tn.Parent;
				// A group that still holds its placeholder child is never empty, so it stays.
				if( tn.Nodes.Count == 0 ) {
					tree.Nodes.Remove(tn);
				}
				tn = tnp;
			}
			LANVEMEXVarInfoEventArgs evt = new LANVEMEXVarInfoEventArgs();
			evt.varInfo = vi;
			evt.action = LANVEMEXVarInfoAction.DELETE;
			evt.item = LANVEMEXVarInfoItem.NONE;
			_fireVarInfoEvent(evt);
		}
		/// <summary>
		/// Find the node that contains the given Melnoro variable.
		/// </summary>
		private TreeNode _findNode(LANVEMEXVarInfo vi) {
			if( vi == null ) {
				return null;
			}
			// vi.name is read as a full dotted path from the root, one Name key per segment.
			string[] splits = vi.name.Split('.');
			TreeNode tn = tree.Nodes[0];
			for( int i = 0; i < splits.Length; i++) {
				tn = tn.Nodes[splits[i]];
			}
			return tn;
		}
		/// <summary>
		/// Add a LANVEMEXVarInfo node to the tree.
		/// </summary>
		public void addVar(LANVEMEXVarInfo vi) {
			// Add the node. If the node is a group, add a placeholder (<click to add...>).
			string[] splits = vi.name.Split('.');
			TreeNode tn = tree.Nodes[0];
			for( int i = 0; i < splits.Length-1; i++ ) {
				if( tn.Nodes[splits[i]] == null ) {
					LANVEMEXVarInfo gvi = new LANVEMEXVarInfo();
					gvi.name = splits[i];
					gvi.state = LANVEMEXState.GROUP;
					// Inserting at Count-1 puts the new node just before the trailing "<click to
					// add...>" placeholder, which must stay the last child; a node with no children takes it at 0.
					tn = tn.Nodes.Insert(Math.Max(tn.Nodes.Count-1, 0), splits[i], splits[i]);
					tn.Tag = gvi;
					tn.ImageKey = "group";
					tn.SelectedImageKey = "group";
					addClickNode(tn);
					// Groups created along the path raise their own ADD events before the leaf's.
					// "a.b.x" raises ADD for a, then b, then x.
					LANVEMEXVarInfoEventArgs evt = new LANVEMEXVarInfoEventArgs();
					evt.varInfo = gvi;
					evt.action = LANVEMEXVarInfoAction.ADD;
					evt.item = LANVEMEXVarInfoItem.NONE;
					_fireVarInfoEvent(evt);
				}
				else {
					tn = tn.Nodes[splits[i]];
				}
			}
			string label = splits[splits.Length - 1];
			vi.name = label;
			// vi.name is cut down to its last segment, so a node stores only its leaf name.
			// _listVars rebuilds the dotted path, e.g. "a.b.x" is stored as "x" under groups "a"
			// and "b".
			tn = tn.Nodes.Insert(Math.Max(tn.Nodes.Count-1, 0), label, label);
			tn.Tag = vi;
			tn.ImageKey = vi.stateString;
			tn.SelectedImageKey = vi.stateString;
			if( vi.state == LANVEMEXState.GROUP ) {
				addClickNode(tn);
			}

			if( vi.state == LANVEMEXState.INPUT ) {
				tn.ForeColor = Color.Green;
			}
			else if( vi.state == LANVEMEXState.OUTPUT ) {
				tn.ForeColor = Color.Blue;
			}
			LANVEMEXVarInfoEventArgs ev = new LANVEMEXVarInfoEventArgs();
			ev.varInfo = vi;
			ev.action = LANVEMEXVarInfoAction.ADD;
			ev.item = LANVEMEXVarInfoItem.NONE;
			_fireVarInfoEvent(ev);
			// Finally, make this node the selected node.
			tree.SelectedNode = tn;
		}
		public void RefreshProps() {
			props.varInfo = selectedVarInfo;
		}
		private void props_VarInfoChanged(object sender, LANVEMEXVarInfoEventArgs e) {
			if( e.item == LANVEMEXVarInfoItem.STATE ) {
				// Need to change the tree image, etc.
				LANVEMEXVarInfo vi = e.varInfo;
				// Treats the change as belonging to the selected node, since the properties pane
				// shows that node's variable.
				TreeNode tn = tree.SelectedNode;

				// Assumes each LANVEMEXState number matches the image list order set in
				// InitializeComponent: input 0, output 1, component 2, group 3.
				tn.ImageIndex = (int)vi.state;
				tn.SelectedImageIndex = (int)vi.state;

				if( vi.state == LANVEMEXState.INPUT ) {
					tn.ForeColor = Color.Green;
				}
				else if( vi.state == LANVEMEXState.OUTPUT ) {
					tn.ForeColor = Color.Blue;
				}
				if( vi.state == LANVEMEXState.GROUP ) {
					addClickNode(tn);
				}
				else {
					// Remove any click to add or children from this node.
					tn.Nodes.Clear();
				}
			}
			_fireVarInfoEvent(e);
		}
		public event VarInfoEventHandler VarInfoEvent;
		private void _fireVarInfoEvent(LANVEMEXVarInfoEventArgs e) {
			if( VarInfoEvent != null ) {
				VarInfoEvent(this, e);
			}
		}
		private void tree_AfterLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e) {
			LANVEMEXVarInfo vi = e.Node.Tag as LANVEMEXVarInfo;
			// If label is null, it means user didn't change the name.
			if( e.Label == null ) {
				return;
			}
			if( vi == null ) {
				return;
			}
			if( ! LANVEMEXVarInfo.isValidName(e.Label) ) {
				System.Windows.Forms.MessageBox.Show("Error: Bad variable name.\nName: \"" + e.Label + "\"");
				e.CancelEdit = true;
			}
			else {
				vi.name = e.Label;
				e.Node.Name = e.Label;
				LANVEMEXVarInfoEventArgs evt = new LANVEMEXVarInfoEventArgs();
				evt.varInfo = vi;
				evt.action = LANVEMEXVarInfoAction.CHANGE;
				evt.item = LANVEMEXVarInfoItem.NAME;
				_fireVarInfoEvent(evt);
			}
		}
		private void tree_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {
			if( e.KeyCode == Keys.Delete ) {
				if( (tree.SelectedNode != null) && (tree.SelectedNode != tree.Nodes[0] /* root */) ) {
					LANVEMEXVarInfo vi = (LANVEMEXVarInfo)tree.SelectedNode.Tag;
					// The node's children go with it, but only one DELETE event is fired, carrying
					// this node's Tag. That Tag is null for a placeholder.
					tree.Nodes.Remove(tree.SelectedNode);
					LANVEMEXVarInfoEventArgs evt = new LANVEMEXVarInfoEventArgs();
					evt.varInfo = vi;
					evt.action = LANVEMEXVarInfoAction.DELETE;
					evt.item = LANVEMEXVarInfoItem.NONE;
					_fireVarInfoEvent(evt);
				}
			}
		}
		private void tree_EnabledChanged(object sender, System.EventArgs e) {
			foreach( TreeNode tn in tree.Nodes ) {
				_refreshColors(tn);
			}
		}
		private void _refreshColors(TreeNode node) {
			if( ! tree.Enabled ) {
				node.ForeColor = SystemColors.GrayText;
			}
			else {
				if( node.Tag is LANVEMEXVarInfo ) {
					LANVEMEXVarInfo vi = (LANVEMEXVarInfo)node.Tag;
					if( vi.state == LANVEMEXState.INPUT ) {
						node.ForeColor = Color.Green;
					}
					else if( vi.state == LANVEMEXState.OUTPUT ) {
						node.ForeColor = Color.Blue;
					}
					else {
						node.ForeColor = SystemColors.ControlText;
					}
				}
				else {
					node.ForeColor = SystemColors.ControlText;
				}
			}
			foreach( TreeNode tn in node.Nodes ) {
				_refreshColors(tn);
			}
		}
		#endregion
		#region Component Designer generated code
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Timer focusTimer;
		private System.Windows.Forms.ImageList imageList;
		private LANVEMEXPropsCtl props;
		public System.Windows.Forms.TreeView tree;
		private System.Windows.Forms.Panel divider;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if( disposing && components != null ) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.TreeNode rootNode = new System.Windows.Forms.TreeNode("ComponentName");
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LANVEMEXVarsCtl));
			this.tree = new System.Windows.Forms.TreeView();
			this.imageList = new System.Windows.Forms.ImageList(this.components);
			this.focusTimer = new System.Windows.Forms.Timer(this.components);
			this.divider = new System.Windows.Forms.Panel();
			this.props = new LANVEMEXPropsCtl();
			this.SuspendLayout();
			//
			// tree
			//
			this.tree.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.tree.HideSelection = false;
			this.tree.ImageIndex = 0;
			this.tree.ImageList = this.imageList;
			this.tree.LabelEdit = true;
			this.tree.Location = new System.Drawing.Point(0, 0);
			this.tree.Margin = new System.Windows.Forms.Padding(3, 3, 3, 1);
			this.tree.Name = "tree";
			rootNode.ImageKey = "component";
			rootNode.Name = "Node0";
			rootNode.SelectedImageKey = "component";
			rootNode.Tag = "root";
			rootNode.Text = "ComponentName";
			this.tree.Nodes.AddRange(new System.Windows.Forms.TreeNode[] { rootNode });
			this.tree.SelectedImageIndex = 0;
			this.tree.ShowRootLines = false;
			this.tree.Size = new System.Drawing.Size(348, 352);
			this.tree.TabIndex = 0;
			this.tree.BeforeLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.tree_BeforeLabelEdit);
			this.tree.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.tree_AfterLabelEdit);
			this.tree.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tree_AfterSelect);
			this.tree.EnabledChanged += new System.EventHandler(this.tree_EnabledChanged);
			this.tree.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tree_KeyDown);
			//
			// imageList
			//
			this.imageList.ImageStream = (System.Windows.Forms.ImageListStreamer)resources.GetObject("imageList.ImageStream");
			this.imageList.TransparentColor = System.Drawing.Color.Transparent;
			this.imageList.Images.SetKeyName(0, "input");
			this.imageList.Images.SetKeyName(1, "output");
			this.imageList.Images.SetKeyName(2, "component");
			this.imageList.Images.SetKeyName(3, "group");
			//
			// focusTimer
			//
			this.focusTimer.Interval = 10;
			this.focusTimer.Tick += new System.EventHandler(this.focusTimer_Tick);
			//
			// divider
			//
			this.divider.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.divider.Location = new System.Drawing.Point(0, 354);
			this.divider.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.divider.Name = "divider";
			this.divider.Size = new System.Drawing.Size(348, 10);
			this.divider.TabIndex = 11;
			this.divider.Paint += new System.Windows.Forms.PaintEventHandler(this.divider_Paint);
			this.divider.MouseClick += new System.Windows.Forms.MouseEventHandler(this.divider_MouseClick);
			this.divider.Resize += new System.EventHandler(this.divider_Resize);
			//
			// props
			//
			this.props.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.props.Location = new System.Drawing.Point(0, 366);
			this.props.Margin = new System.Windows.Forms.Padding(3, 1, 3, 3);
			this.props.Name = "props";
			this.props.showAll = true;
			this.props.Size = new System.Drawing.Size(348, 25);
			this.props.TabIndex = 1;
			this.props.Tag = "131";
			this.props.varInfo = null;
			this.props.VarInfoChanged += new VarInfoEventHandler(this.props_VarInfoChanged);
			//
			// LANVEMEXVarsCtl
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.divider);
			this.Controls.Add(this.props);
			this.Controls.Add(this.tree);
			this.Name = "LANVEMEXVarsCtl";
			this.Size = new System.Drawing.Size(348, 391);
			this.ResumeLayout(false);
		}
		#endregion
	}
	
	/// <summary>
	/// This is a generic Windows Hook that returns what control is calling it.
	/// </summary>
	public class LANVEMEXWindowsHook : LocalWindowsHook, IDisposable {
		Form _form;
		public LANVEMEXWindowsHook(Form form) : base(Melnoro.Util.Win32.HookType.WH_GETMESSAGE) {
			_form = form;
			// The delegate is held in a field so it stays referenced while the hook is installed.
			m_filterFunc = new Melnoro.Util.Win32.HookProc(this.LANVEMEXProc);
		}
		~LANVEMEXWindowsHook() {
			Dispose(false);
		}
		protected void Dispose(bool disposing) {
			if(IsInstalled) Uninstall();
			// Finalization is suppressed only on an explicit Dispose. The finalizer path still
			// uninstalls the hook.
			if(disposing) GC.SuppressFinalize(this);
		}
		protected int LANVEMEXProc(int code, IntPtr wParam, IntPtr lParam) {
			// NOTE: It isn't possible to know what the values of the msg variable mean without
			// understanding the code variable. However, practical experience without delving further
			// into that question shows the following heuristics work on the test cases.
			//

			if(code < 0) { // do not process message
				// Negative codes must go straight to the next hook without being processed.
				return Melnoro.Util.Win32.CallNextHookEx(m_hhook, code, wParam, lParam);
			}
			
			// For WH_GETMESSAGE, lParam points to a MSG structure.
			System.Windows.Forms.Message msg = (System.Windows.Forms.Message) Marshal.PtrToStructure(lParam,
				typeof(System.Windows.Forms.Message));
			try {
				Control ctl = Control.FromChildHandle( msg.HWnd );
				if( ctl != null ) {
					// Runs the owning control's message preprocessing. The message is still passed
					// on below whatever the result.
					ctl.PreProcessControlMessage(ref msg);
				}
			}
			catch(Exception e) {
				// Exceptions are swallowed so none leave the hook callback.
				e.ToString();
			}
			return Melnoro.Util.Win32.CallNextHookEx(m_hhook, code, wParam, lParam);
		}
		#region IDisposable Members

		public void Dispose() {
			Dispose(true);
		}

		#endregion
	}
}
