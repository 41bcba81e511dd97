/*
 * Serves as the root of the tree: it wraps a cost object and places a single
 * GcoSystemFolderViewModel for that same node beneath it. The root has no parent, and FillTree
 * lets the root be reused for a new node without rebuilding the item.
 */
using EMViewerLib;
using MvvmFoundation.Wpf;
using EMViewerLib.DAL;
using EMViewerLib.Domain;

namespace EMViewerViewModel.ViewModel
{
  public class GcoTopTreeItem : GcoTreeViewItemViewModel
  {
    GCOTreeCostObject _gcoNode = null;
    Messenger myMsg;
    public GcoTopTreeItem(GCOTreeCostObject node, IImageHandler inIHm, Messenger msg)
    : base(null, inIHm, msg)
    {
      _gcoNode = node;
      myMsg = msg;
      // A null node gives a root with no children instead of a folder built on null.
      if (_gcoNode != null)
      {
        LoadChildren();
      }
    }

    public GcoTopTreeItem()
      : base(null, null, null)
    {
      _gcoNode = null;
      myMsg = null;
    }

    public void FillTree(GCOTreeCostObject node)
    {
      _gcoNode = node;
      // Clearing first keeps repeated FillTree calls from stacking several folder children under
      // the root.
      Children.Clear();

      if (_gcoNode != null)
      {
        LoadChildren();
      }


    }

    #region Public properties
    /// <summary>
    /// Reads _gcoNode directly, so it dereferences null until a non-null node has been supplied.
    /// </summary>
    public string Name { get { return _gcoNode.Name; } }

    public string ImageName
    {
      get
      {
        return @"Images\Folder.png";
      }
    }
    #endregion Public properties
    protected override void LoadChildren()
    {
      GcoSystemFolderViewModel gcosf = new GcoSystemFolderViewModel(_gcoNode, this, GetImageHandler(), myMsg);
      Children.Add(gcosf);
    }
  }
}
