using System.Collections.Generic;
using System.Data;
using TrueViewerDomain;
using TrueViewerViewModels.Interfaces;

namespace TrueViewerViewModels
{
    /// <summary>
    /// Wraps one folder or file of the indexed files' tree for binding; children are built when
    /// the node is created. Every node shares the index statistics of the whole database.
    /// </summary>
    public class DirectoryTreeViewModel : TreeViewItemViewModel
    {
        DirFileBase _dirFileBase;
        IGuiEngine myEng;

        public DataTable FileStats { get; private set; }

        public DirectoryTreeViewModel(DirFileBase inBase, IGuiEngine inEng, DataTable inStats)
        {
            _dirFileBase = inBase;
            myEng = inEng;
            FileStats = inStats;
            LoadChildren();
        }

        public string Name
        {
            get
            {
                return _dirFileBase.GetName();
            }
        }

        protected override void LoadChildren()
        {
            foreach (DirFileBase child in _dirFileBase.GetChildren() ?? new List<DirFileBase>())
            {
                this.Children.Add(new DirectoryTreeViewModel(child, myEng, FileStats));
            }
        }

        public void ShowFileStats()
        {
            myEng.LaunchFileStats(FileStats);
        }
    }
}
