/*
 * Wraps one GCOTreeResource as a leaf node of the cost tree view model, exposing its name,
 * internal name and a relative image path chosen from its resource type. The full constructor
 * passes parent, image handler and messenger to the base class and never calls LoadChildren, so a
 * resource node keeps an empty Children collection.
 */
using System;
using EMViewerLib;
using MvvmFoundation.Wpf;
using EMViewerLib.DAL;
using EMViewerLib.Domain;

namespace EMViewerViewModel.ViewModel
{
  public class GcoResourceViewModel : GcoTreeViewItemViewModel
  {
    GCOTreeResource _res = null;

    Messenger myMsg;

    public GcoResourceViewModel(GCOTreeResource res, GcoActivityViewModel parent, IImageHandler inIHm, Messenger msg)
    : base(parent, inIHm, msg)
    {
      _res = res;
      myMsg = msg ;
    }

    /// <summary>
    /// Leaves _res null, so the properties below dereference null on an instance built this way.
    /// </summary>
    public GcoResourceViewModel()
      : base(null, null, null)
    {
      _res = null;
      myMsg = null;
    }

    #region Public properties

    public string Name { get { return _res.Name; } }
    public string InternalName { get { return _res.InternalName; } }

    /// <summary>
    /// Labor, Material and Other each map to a fixed relative path under Images; any other resource
    /// type yields an empty string.
    /// </summary>
    public string ImageName
    {
      get
      {
        string sImageName = string.Empty;
        if (_res.Type == GCOTreeResource.ResourceType.Labor)
        {
          sImageName = @"Images\LaborResource.png";
        }
        else if (_res.Type == GCOTreeResource.ResourceType.Material)
        {
          sImageName = @"Images\MaterialResource.png";
        }
        else if (_res.Type == GCOTreeResource.ResourceType.Other)
        {
          sImageName = @"Images\Other Cost_Small.png";
        }
        return sImageName;
      }
    }

    #endregion Public properties
  }
}
