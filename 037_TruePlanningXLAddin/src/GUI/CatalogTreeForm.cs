using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TruePlanningXLDomain;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// The layout the temporal and calculator selectors share: the catalog tree to pick from, the
    /// tree of what is picked, and Add, Remove, Clear, OK and Cancel. Paths join node names with
    /// "~!~", as the view models split them.
    /// </summary>
    public abstract class CatalogTreeForm : Form
    {
        protected TreeView tv_ToBeSelected;
        protected TreeView tv_Selected;
        protected Button btn_Add, btn_Remove, btn_Clear, btn_OK, btn_Cancel;

        protected CatalogTreeForm()
        {
            this.tv_ToBeSelected = new TreeView { Name = "tv_ToBeSelected", PathSeparator = "~!~", Dock = DockStyle.Left, Width = 320 };
            this.tv_Selected = new TreeView { Name = "tv_Selected", PathSeparator = "~!~", Dock = DockStyle.Fill };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true };
            this.btn_Add = AddButton(buttons, "btn_Add", "Add");
            this.btn_Remove = AddButton(buttons, "btn_Remove", "Remove");
            this.btn_Clear = AddButton(buttons, "btn_Clear", "Clear");
            this.btn_OK = AddButton(buttons, "btn_OK", "OK");
            this.btn_Cancel = AddButton(buttons, "btn_Cancel", "Cancel");
            this.Controls.Add(this.tv_Selected);
            this.Controls.Add(this.tv_ToBeSelected);
            this.Controls.Add(buttons);
            this.AcceptButton = this.btn_OK;
            this.CancelButton = this.btn_Cancel;
            this.Size = new System.Drawing.Size(700, 500);
            this.StartPosition = FormStartPosition.CenterScreen;
        }

        private static Button AddButton(FlowLayoutPanel panel, string name, string text)
        {
            var btn = new Button { Name = name, Text = text };
            panel.Controls.Add(btn);
            return btn;
        }

        /// <summary>
        /// Catalog, cost object and input levels, then each input's calculators when withCalculators.
        /// </summary>
        protected static void FillTree(TreeView tv, List<CatalogDef> data, bool withCalculators)
        {
            tv.BeginUpdate();
            tv.Nodes.Clear();
            foreach (CatalogDef cat in data ?? new List<CatalogDef>())
            {
                TreeNode catNode = tv.Nodes.Add(cat.Name);
                foreach (CostObjectDef co in cat.myCOs)
                {
                    TreeNode coNode = catNode.Nodes.Add(co.Name);
                    foreach (InputDef inp in co.myInputs)
                    {
                        TreeNode inpNode = coNode.Nodes.Add(inp.Name);
                        if (withCalculators) inp.Calculators.ForEach(c => inpNode.Nodes.Add(c));
                    }
                }
            }
            tv.EndUpdate();
        }

        /// <summary>
        /// The names of the children of the node at path ("" for the top level), as an n-by-1
        /// array; an unknown path gives an empty array.
        /// </summary>
        public object[,] GetTreeData(string path)
        {
            TreeNodeCollection nodes = this.tv_ToBeSelected.Nodes;
            if (!string.IsNullOrEmpty(path))
            {
                foreach (string bit in System.Text.RegularExpressions.Regex.Split(path, "~!~"))
                {
                    TreeNode node = nodes.Cast<TreeNode>().FirstOrDefault(n => n.Text == bit);
                    if (node == null) return new object[0, 1];
                    nodes = node.Nodes;
                }
            }
            object[,] res = new object[nodes.Count, 1];
            for (int r = 0; r < nodes.Count; r++) res[r, 0] = nodes[r].Text;
            return res;
        }

        public void CloseDialog()
        {
            this.Close();
        }
    }
}
