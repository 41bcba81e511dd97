/*
 * Builds a folder node for a cost object and eagerly creates one GcoCostObjectViewModel child per
 * child node returned by the node. Its image comes as bytes from the shared image handler, looked
 * up by the node's internal name.
 */
using EMViewerLib;
using MvvmFoundation.Wpf;
using EMViewerLib.DAL;
using EMViewerLib.Domain;

namespace EMViewerViewModel.ViewModel
{
  public class GcoSystemFolderViewModel : GcoTreeViewItemViewModel
  {
    readonly GCOTreeCostObject _node;
    Messenger myMsg;

    public GcoSystemFolderViewModel(GCOTreeCostObject node, GcoTreeViewItemViewModel parent, IImageHandler inIH, Messenger msg)
    : base(parent, inIH, msg)
    {
      _node = node;
      myMsg = msg;
      // Runs after _node and myMsg are assigned, because LoadChildren reads both to build the
      // children.
      LoadChildren();
    }

    public GcoSystemFolderViewModel()
      : base(null, null, null)
    {
      _node = null;

      myMsg = null;
    }

    #region Public properties

    public string Name { get { return _node.Name; } }

    /// <summary>
    /// Returns image bytes, not a path, despite the name; the lookup key is the node's internal
    /// name.
    /// </summary>
    public byte[] ImageName
    {
      get
      {
        return GetImageHandler().GetImageData(_node.InternalName); 
      }
    }
    #endregion Public properties

    protected override void LoadChildren()
    {
      // Each child view model gets this folder as parent and the same image handler and messenger,
      // so the whole subtree shares them.
      foreach (GCOTreeCostObject child in _node.GetChildNodes())
      {
        GcoCostObjectViewModel cgcosObj = new GcoCostObjectViewModel(child, this, GetImageHandler(), myMsg);
        Children.Add(cgcosObj);
      }
    }
  }
}
