// Stand-in for Krypton.Navigator, Krypton.Workspace, Krypton.Docking and Krypton.Ribbon (not served):
// a page is a panel, a workspace shows its pages as tabs, and the ribbon keeps its recent-documents list.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace Krypton.Navigator
{
    public class KryptonPage : Panel
    {
        public KryptonPage() { Dock = DockStyle.Fill; LastVisibleSet = true; }

        /// <summary>The value last given to Visible, whether or not the page is shown now.</summary>
        public bool LastVisibleSet { get; private set; }
        public new bool Visible
        {
            get { return base.Visible; }
            set { LastVisibleSet = value; base.Visible = value; if (VisibleSet != null) VisibleSet(value); }
        }

        internal Action<bool> VisibleSet;
        public string TextTitle { get; set; }
        public string TextDescription { get; set; }
        public string UniqueName { get; set; }
    }
}

namespace Krypton.Workspace
{
    using Krypton.Navigator;

    /// <summary>Shows each page of Pages on a tab of its own; ActivePage is the page of the selected tab.</summary>
    public class KryptonWorkspace : TabControl
    {
        public KryptonWorkspace() { Pages = new PageCollection(this); }
        public PageCollection Pages { get; private set; }

        public KryptonPage ActivePage
        {
            get { return SelectedTab == null ? null : SelectedTab.Controls.OfType<KryptonPage>().FirstOrDefault(); }
            set { foreach (TabPage tab in TabPages) if (tab.Controls.Contains(value)) SelectedTab = tab; }
        }

        public class PageCollection : Collection<KryptonPage>
        {
            private readonly KryptonWorkspace _owner;
            public PageCollection(KryptonWorkspace owner) { _owner = owner; }
            protected override void InsertItem(int index, KryptonPage item)
            {
                base.InsertItem(index, item);
                TabPage tab = new TabPage(item.Text);
                item.TextChanged += (s, e) => tab.Text = item.Text;
                tab.Controls.Add(item);
                if (item.LastVisibleSet) _owner.TabPages.Insert(Shown(index), tab);
                item.VisibleSet = visible => Show(item, tab, visible);
            }

            /// <summary>A hidden page's tab leaves the workspace; shown again, it goes back to its place.</summary>
            private void Show(KryptonPage page, TabPage tab, bool visible)
            {
                if (!visible) _owner.TabPages.Remove(tab);
                else if (!_owner.TabPages.Contains(tab)) _owner.TabPages.Insert(Shown(IndexOf(page)), tab);
            }

            private int Shown(int index) { return this.Take(index).Count(p => p.LastVisibleSet); }
            protected override void RemoveItem(int index)
            {
                _owner.TabPages.Remove((TabPage)this[index].Parent);
                this[index].VisibleSet = null;
                base.RemoveItem(index);
            }
        }
    }
}

namespace Krypton.Docking
{
    public class KryptonDockableWorkspace : Krypton.Workspace.KryptonWorkspace { }
}

namespace Krypton.Ribbon
{
    /// <summary>An entry of the application button's recent-documents list.</summary>
    public class KryptonRibbonRecentDoc : Component
    {
        public string Text { get; set; }
        public object Tag { get; set; }
        public event EventHandler Click;
        /// <summary>Raises Click, as choosing the entry in the application menu does.</summary>
        public void PerformClick() { if (Click != null) Click(this, EventArgs.Empty); }
    }

    public class KryptonRibbonAppButton
    {
        public KryptonRibbonAppButton() { AppButtonRecentDocs = new Collection<KryptonRibbonRecentDoc>(); }
        public Collection<KryptonRibbonRecentDoc> AppButtonRecentDocs { get; private set; }
    }

    public class KryptonRibbon : MenuStrip
    {
        public KryptonRibbon() { RibbonAppButton = new KryptonRibbonAppButton(); }
        public KryptonRibbonAppButton RibbonAppButton { get; private set; }
    }
}
