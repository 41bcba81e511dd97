/*
 * Shows one template in a borderless dialog: its image, its metadata as styled text in a read-only
 * rich text box, and a checkable tree of cost objects built from the template's flat item list.
 * The previous and next buttons ask the template container for a neighbouring template, swap it
 * into _template and rebuild everything through SetValues. Create runs BtnCreateClicked, which
 * closes with OK either directly or after showing download text and downloading. On an OK close
 * the checked tree nodes are collected into the template's selected items. A transparent overlay
 * on the top row lets the user drag the window, and _isTreeBeingModified stops AfterCheck from
 * reacting to check changes the code makes itself.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using TPDotNetDll.Templates;
using static TPDotNetDll.Utility;
using static TPDotNetDll.Templates.TemplateGlobals;

namespace GalvaNo
{
    public partial class TemplateDetailControl : Form
    {
        /// <summary>
        /// Template currently on display; prev/next navigation replaces it, and the Template
        /// property exposes it.
        /// </summary>
        private Template _template;
        /// <summary>
        /// Overlay placed over the top row by the constructor; its mouse events drive window
        /// dragging.
        /// </summary>
        private Globals.TransparentCtrl topTransparentControl = new Globals.TransparentCtrl();
        private bool _dragging;

        /// <summary>
        /// Screen cursor position captured on mouse down, the origin for the drag offset.
        /// </summary>
        private Point _dragCursorPoint;

        /// <summary>
        /// Form location captured on mouse down; the drag offset is added to this, not to the
        /// current location.
        /// </summary>
        private Point _dragFormPoint;
        /// <summary>
        /// Read only inside SetValues, so it must be set before Load to show downloading text
        /// instead of details.
        /// </summary>
        private bool _isDoubleClick;
        /// <summary>
        /// Source of neighbouring templates and of the has-next/has-previous checks for the arrow
        /// buttons.
        /// </summary>
        private ITemplateContainer _templateContainer;
        /// <summary>
        /// True while code changes check states, so treePreview_AfterCheck returns without
        /// cascading.
        /// </summary>
        private bool _isTreeBeingModified;

        public TemplateDetailControl(Template template, ITemplateContainer templateContainer)
        {
            _templateContainer = templateContainer;
            _template = template;
            _isTreeBeingModified = false;
            // Must run before the lines below, which use btnCreate and the table layout it
            // creates.
            InitializeComponent();

            _isDoubleClick = false;

            this.btnCreate.SetControlValues(global::GalvaNo.Properties.Resources.newTemplate, Globals.GetDisplayName(26438, "Create"));

            topTransparentControl.Dock = DockStyle.Fill;
            topTransparentControl.MouseDown += topTransparentControl_MouseDown;
            topTransparentControl.MouseMove += topTransparentControl_MouseMove;
            topTransparentControl.MouseUp += topTransparentControl_MouseUp;
            this.tableLayoutPanelTemplateDetail.Controls.Add(topTransparentControl, 0, 0);
            // Spans ColumnCount - 1 = 4 columns (0 to 3) of the 20-pixel top row, leaving column 4
            // free so clicks still reach pictureBoxClose there.
            this.tableLayoutPanelTemplateDetail.SetColumnSpan(topTransparentControl, this.tableLayoutPanelTemplateDetail.ColumnCount - 1);
            // Puts the overlay above anything else in those cells so it receives the mouse events.
            topTransparentControl.BringToFront();
            this.StartPosition = FormStartPosition.CenterParent;

            TPDotNetDll.Utility.Image.AdjustPictureBoxSize(pictureBoxClose, -1f);
            TPDotNetDll.Utility.Image.AdjustPictureBoxSize(pictureBoxTemplate, -1f);

        }

        /// <summary>
        /// Changing this after Load has no effect until SetValues runs again, for example after
        /// navigation.
        /// </summary>
        public bool IsDoubleClick { get => _isDoubleClick; set => _isDoubleClick = value; }
        public Template Template { get => _template; set => _template = value; }

        #region Event Handlers

        private void TemplateDetailControl_Load(object sender, EventArgs e)
        {
            SetValues();
        }

        /// <summary>
        /// Runs on Load and after every prev/next step, so it must fully reset the view for the
        /// current _template.
        /// </summary>
        private void SetValues()
        {
            this.pictureBoxTemplate.Image = _template.Image;
            // make the image fit the box as much as possible
            this.pictureBoxTemplate.SizeMode = PictureBoxSizeMode.StretchImage;

            HandleNextPrevVisibility();

            // Double-click mode shows only the downloading message and never builds the tree.
            if (_isDoubleClick)
            {
                SetDownloadingInfo();
                this.btnCreate.Visible = false;
            }
            else
            {
                SetTemplateDetailInfo();
                // Removing before adding keeps exactly one Create handler however many times
                // SetValues runs.
                this.btnCreate.controlClicked -= btnCreate_Click;
                this.btnCreate.controlClicked += btnCreate_Click;
                this.btnCreate.Visible = true;
            }
        }

        /// <summary>
        /// Each block sets SelectionFont or SelectionColor before AppendText, and that style
        /// applies to the text appended after it.
        /// </summary>
        private void SetTemplateDetailInfo()
        {
            this.richTextBoxMetaData.ResetText();
            this.richTextBoxMetaData.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 12, FontStyle.Bold);
            this.richTextBoxMetaData.SelectionColor = Color.SteelBlue;
            this.richTextBoxMetaData.AppendText(_template.Title);
            this.richTextBoxMetaData.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 9, FontStyle.Regular);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);

            this.richTextBoxMetaData.SelectionColor = Color.SteelBlue;
            string strProvidedBy = Globals.GetDisplayName(26436, "Provided by") + ": ";
            this.richTextBoxMetaData.AppendText(strProvidedBy);
            this.richTextBoxMetaData.SelectionColor = Color.Black;
            this.richTextBoxMetaData.AppendText(_template.Author);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);

            this.richTextBoxMetaData.SelectionColor = Color.SteelBlue;
            string version = Globals.GetDisplayName(26480, "Version") + ": ";
            this.richTextBoxMetaData.AppendText(version);
            this.richTextBoxMetaData.SelectionColor = Color.Black;
            this.richTextBoxMetaData.AppendText(_template.Version.ToString());
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);

            //category
            this.richTextBoxMetaData.SelectionColor = Color.SteelBlue;
            string strCategory = Globals.GetDisplayName(26435, "Category") + ": ";
            this.richTextBoxMetaData.AppendText(strCategory);
            this.richTextBoxMetaData.SelectionColor = Color.Black;
            this.richTextBoxMetaData.AppendText(_template.Category);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);

            // keywords
            this.richTextBoxMetaData.SelectionColor = Color.SteelBlue;
            this.richTextBoxMetaData.AppendText(Globals.GetDisplayName(26456, "Keywords") + ": ");
            this.richTextBoxMetaData.SelectionColor = Color.Black;
            var keywords = _template.Keywords;
            // Example: "a;b; c" becomes "a; b;  c" here and "a; b; c" after the next line.
            keywords = keywords.Replace(";", "; ");
            keywords = keywords.Replace(";  ", "; "); // hope no more than two blank list
            this.richTextBoxMetaData.AppendText(keywords);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            //size
            this.richTextBoxMetaData.SelectionColor = Color.SteelBlue;
            string size = Globals.GetDisplayName(26440, "Download size:") + " ";
            this.richTextBoxMetaData.AppendText(size);
            this.richTextBoxMetaData.SelectionColor = Color.Black;
            this.richTextBoxMetaData.AppendText(_template.Size.ToString() + " KB");
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            //description 
            this.richTextBoxMetaData.SelectionColor = Color.SteelBlue;
            string strDescription = Globals.GetDisplayName(26457, "Description") + ": ";
            this.richTextBoxMetaData.AppendText(strDescription);
            this.richTextBoxMetaData.SelectionColor = Color.Black;
            this.richTextBoxMetaData.AppendText(_template.Description);
            // Turns vertical scrolling back on after the message views switched it off.
            this.richTextBoxMetaData.ScrollBars = RichTextBoxScrollBars.Vertical;

            treePreview.ImageList = Globals.coTreeImageList;
            // Setting the flag first makes the AfterCheck events raised by newNode.Checked below
            // return at once.
            _isTreeBeingModified = true;
            treePreview.Nodes.Clear();
            // In preview-only mode no check boxes are shown, but every node is still marked
            // checked.
            treePreview.CheckBoxes = !Globals.PreviewOnly;

            // lsNodes acts as a stack holding the latest node at each depth, indexed by level, so
            // each item attaches to lsNodes[level - 1]. Example with levels 0,1,2,1 (A,B,C,D): A
            // is root [A]; B under A [A,B]; C under B [A,B,C]; D under A, then RemoveRange(1,2)
            // leaves [A] and D is pushed, giving [A,D].
            int nIndex = 0;
            List<TreeNode> lsNodes = new List<TreeNode>();
            TreeNode newNode = null;

            foreach (var item in _template.CoTreeItems.costObjects)
            {
                // The first item always becomes the only root whatever its level; each later
                // item's level must be between 1 and the current stack size or the index lookup
                // throws.
                if (nIndex == 0)
                    newNode = treePreview.Nodes.Add(nIndex.ToString(), item.name, item.defName, item.defName);
                else
                {
                    newNode = lsNodes[item.level - 1].Nodes.Add(nIndex.ToString(), item.name, item.defName, item.defName);
                    if (item.level < lsNodes.Count)
                    {
                        lsNodes.RemoveRange(item.level, lsNodes.Count - item.level);
                    }
                }
                // Every node starts checked, so by default the whole tree is selected.
                newNode.Checked = true;
                // Keeping the item in Tag lets GetSelectedTreeItems return the original COTreeItem
                // objects.
                newNode.Tag = item;

                lsNodes.Add(newNode);
                nIndex++;
            }
            treePreview.ExpandAll();

            // An empty item list leaves the stack empty, so the tree is hidden and the no-preview
            // label shown.
            if (lsNodes.Count > 0)
            {
                treePreview.SelectedNode = lsNodes[0];
                treePreview.Visible = true;
                labelNoPreview.Visible = false;
            }
            else
            {
                treePreview.Visible = false;
                labelNoPreview.Visible = true;
            }
            _isTreeBeingModified = false;
        }

        /// <summary>
        /// Four blank lines push the message down the box; the template's Name follows in a smaller
        /// indented style.
        /// </summary>
        private void SetDownloadingInfo()
        {
            this.richTextBoxMetaData.ResetText();
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 12, FontStyle.Bold);
            this.richTextBoxMetaData.SelectionColor = Color.CornflowerBlue;
            this.richTextBoxMetaData.AppendText(Globals.GetDisplayName(26437, "Downloading your template"));
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);

            this.richTextBoxMetaData.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 11, FontStyle.Regular);
            this.richTextBoxMetaData.SelectionIndent = 10;
            this.richTextBoxMetaData.SelectionColor = Color.SteelBlue;
            this.richTextBoxMetaData.SelectionAlignment = HorizontalAlignment.Left;
            this.richTextBoxMetaData.AppendText(_template.Name);
            // Repaints immediately because BtnCreateClicked then blocks the UI thread with
            // Thread.Sleep before closing.
            this.richTextBoxMetaData.Refresh();
        }

        /// <summary>
        /// Same layout as the downloading text; scroll bars are switched off until
        /// SetTemplateDetailInfo restores them.
        /// </summary>
        private void SetNoInternetInfo()
        {
            this.richTextBoxMetaData.ResetText();
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 12, FontStyle.Bold);
            this.richTextBoxMetaData.SelectionColor = Color.CornflowerBlue;
            this.richTextBoxMetaData.AppendText(Globals.GetDisplayName(26477, "No Internet connection. Can't get online template."));
            this.richTextBoxMetaData.ScrollBars = RichTextBoxScrollBars.None;
            this.richTextBoxMetaData.Refresh();
        }

        private void btnCreate_Click(object sender, EventArgs e)
        {
            BtnCreateClicked();
        }

        /// <summary>
        /// Blank templates close with OK and IsDownloaded false. Online and Monte Carlo templates
        /// do the same when online search is off; otherwise they download and close when a
        /// connection is found, or stay open with the no-connection message. Any other type only
        /// toggles the cursor.
        /// </summary>
        public void BtnCreateClicked()
        {
            try
            {
                this.Cursor = Cursors.WaitCursor;
                if (_template.Type == TEMPLATE_TYPE.BLANK)
                {
                    _template.IsDownloaded = false;
                    this.Close(System.Windows.Forms.DialogResult.OK);
                }
                else if (_template.Type == TEMPLATE_TYPE.ONLINE || _template.Type == TEMPLATE_TYPE.MONTECARLO)
                {
                    if (!Globals.SearchOnlineTemplates)
                    {
                        _template.IsDownloaded = false;
                        this.Close(System.Windows.Forms.DialogResult.OK);
                    }
                    else
                    {
                        if (Globals.DetectInternetConnection())
                        {
                            SetDownloadingInfo();
                            // Runs on the UI thread, so the window freezes for one second with the
                            // downloading text on screen.
                            Thread.Sleep(1000);            // This will show the downloading info before close
                            _template.IsDownloaded = true;
                            Globals.DownloadTemplates(_template);

                            this.Close(System.Windows.Forms.DialogResult.OK);
                        }
                        else
                        {
                            SetNoInternetInfo();
							_template.IsDownloaded = false;
                        }
					    // Reached after both branches; when no connection is found this hides
					    // Create so the message cannot be retried from here.
					    this.btnCreate.Visible = false;
                    }
				}
            }
            catch
            {
                SetNoInternetInfo();
                _template.IsDownloaded = false;
				this.btnCreate.Visible = false;
			}
            finally
            {
                // Runs on every path, including after the form has been closed.
                this.Cursor = Cursors.Default;
			}
        }

        /// <summary>
        /// Same layout as the no-connection view but with caller-supplied text, and it also clears
        /// IsDownloaded and hides Create.
        /// </summary>
        private void SetErrorMessage(string errorMesage)
        {
            this.richTextBoxMetaData.ResetText();
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.AppendText(Environment.NewLine);
            this.richTextBoxMetaData.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 12, FontStyle.Bold);
            this.richTextBoxMetaData.SelectionColor = Color.CornflowerBlue;
            this.richTextBoxMetaData.AppendText(errorMesage);
            this.richTextBoxMetaData.ScrollBars = RichTextBoxScrollBars.None;
            this.richTextBoxMetaData.Refresh();

            _template.IsDownloaded = false;
			this.btnCreate.Visible = false;
		}

        private void pictureBoxClose_MouseEnter(object sender, EventArgs e)
        {
            this.pictureBoxClose.BackColor = Color.LightBlue;
        }

        private void pictureBoxClose_MouseLeave(object sender, EventArgs e)
        {
            this.pictureBoxClose.BackColor = Color.Transparent;
        }

        /// <summary>
        /// Closing with Cancel skips collecting checked nodes, so CoTreeItemsSelected keeps
        /// whatever it held before.
        /// </summary>
        private void pictureBoxClose_Click(object sender, EventArgs e)
        {
            Close(System.Windows.Forms.DialogResult.Cancel);
        }

        /// <summary>
        /// Fits the box to its content plus 5 pixels; content 200 high gives a box 205 high.
        /// </summary>
        private void richTextBoxTemplateDetail_ContentsResized(object sender, ContentsResizedEventArgs e)
        {
            RichTextBox richTextBox = sender as RichTextBox;
            richTextBox.Height = e.NewRectangle.Height + 5;
        }

        /// <summary>
        /// Captures both positions so MouseMove can move the form by the cursor's travel from this
        /// point.
        /// </summary>
        private void topTransparentControl_MouseDown(object sender, EventArgs e)
        {
            _dragging = true;
            _dragCursorPoint = Cursor.Position;
            _dragFormPoint = (this as TemplateDetailControl).Location;
        }

        private void topTransparentControl_MouseMove(object sender, EventArgs e)
        {
            if (_dragging)
            {
                // Example: drag starts with cursor (500,300) and form (100,100); cursor at
                // (520,290) gives dif (20,-10) and form (120,90), keeping the grab point under the
                // cursor.
                Point dif = Point.Subtract(Cursor.Position, new Size(_dragCursorPoint.X, _dragCursorPoint.Y));
                (this as TemplateDetailControl).Location = Point.Add(_dragFormPoint, new Size(dif));
            }
        }

        private void topTransparentControl_MouseUp(object sender, MouseEventArgs e)
        {
            _dragging = false;
        }

        #endregion Event Handlers

        private void TemplateDetailControl_Shown(object sender, EventArgs e)
        {
        }

        private void nextTemplateBtn_Click(object sender, EventArgs e)
        {
            // A null result leaves the current template and view unchanged.
            Template nextTemplate = _templateContainer.GetNextTemplate(_template);
            if(nextTemplate != null)
            {
                _template = nextTemplate;
                SetValues();
            }
        }

        private void prevTemplateBtn_Click(object sender, EventArgs e)
        {
            Template prevTemplate = _templateContainer.GetPreviousTemplate(_template);
            if (prevTemplate != null)
            {
                _template = prevTemplate;
                SetValues();
            }
        }

        /// <summary>
        /// Re-run on each SetValues, so each arrow hides whenever the container reports no
        /// neighbour in that direction.
        /// </summary>
        private void HandleNextPrevVisibility()
        {
            if (_templateContainer.HasPreviousTemplate(_template))
            {
                prevTemplateBtn.Show();
            }
            else
            {
                prevTemplateBtn.Hide();
            }

            if (_templateContainer.HasNextTemplate(_template))
            {
                nextTemplateBtn.Show();
            }
            else
            {
                nextTemplateBtn.Hide();
            }

        }

        /// <summary>
        /// Checking a node checks all its ancestors and, unless Ctrl is held, all its descendants;
        /// Ctrl+check selects the node without its children. Unchecking a node unchecks its whole
        /// subtree. Keeping ancestors checked matters because GetSelectedTreeItems stops descending
        /// at any unchecked node.
        /// </summary>
        private void treePreview_AfterCheck(object sender, TreeViewEventArgs e)
        { // https://stackoverflow.com/a/18118590
            if (_isTreeBeingModified)
            {
                return;
            }
            // The assignments below raise AfterCheck again; the flag turns those nested calls into
            // no-ops.
            _isTreeBeingModified = true;

            bool CTRLKeyPressed = ModifierKeys.HasFlag(Keys.Control);

            if (e.Node.Checked)
            {
                // Also check all its parents
                for (var p = e.Node.Parent; p != null; p = p.Parent)
                {
                    p.Checked = true;
                }

                if (!CTRLKeyPressed)
                {
                    treePreview_RecurseCheck(e.Node, true);
                }
            }
            else
            {
                treePreview_RecurseCheck(e.Node, false);
            }

            // Hide Create / download button if the top node is not checked
            if (treePreview.Nodes[0].Checked)
            {
                btnCreate.Visible = true;
            }
            else
            {
                btnCreate.Visible = false;
            }
            _isTreeBeingModified = false;

        }

        /// <summary>
        /// Depth-first walk that sets every descendant of nodeIn to the same state, not just the
        /// direct children.
        /// </summary>
        private void treePreview_RecurseCheck(TreeNode nodeIn, bool check)
        {
            foreach (TreeNode node in nodeIn.Nodes)
            {
                node.Checked = check;
                treePreview_RecurseCheck(node, check);
            }
        }

        /// <summary>
        /// Pre-order walk that adds checked nodes and skips an unchecked node's whole subtree, so
        /// results keep the original list order. Example: root and one child checked, a grandchild
        /// under an unchecked child gives two items.
        /// </summary>
        private void GetSelectedTreeItems(ref COTreeItems items, TreeNode nodeIn)
        {
            // Check if we are selected
            if (nodeIn.Checked)
            {
                items.costObjects.Add((COTreeItem)nodeIn.Tag);
                // Check all our child nodes to see if we are selected
                if (nodeIn.Nodes.Count > 0)
                {
                    foreach (TreeNode node in nodeIn.Nodes)
                    {
                        GetSelectedTreeItems(ref items, node);
                    }
                }
            }
        }

        /// <summary>
        /// Sets DialogResult before collecting, and only an OK close on a non-empty tree overwrites
        /// CoTreeItemsSelected, starting from the root node.
        /// </summary>
        private void Close(DialogResult result)
        {
            DialogResult = result;

            // Get the selected tree items
            if (result == DialogResult.OK && treePreview.Nodes.Count > 0)
            {
                COTreeItems items = new COTreeItems();
                GetSelectedTreeItems(ref items, treePreview.Nodes[0]);
                _template.CoTreeItemsSelected = items;
            }
            this.Close();

        }

        /// <summary>
        /// Escape calls the base Close directly, so no selection is collected; returning true marks
        /// the key handled.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if (keyData == Keys.Escape)
            {
                this.Close();
                return true;
            }

            return base.ProcessCmdKey(ref msg, keyData);
        }

    }
}
