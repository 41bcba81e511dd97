/*
 * Base view model for every tree node, holding the parent link, an observable child list, a
 * generated GUID, the selection flag and text highlight colours bound to the view. Derived nodes
 * override LoadChildren to populate Children from their domain objects. Lookups by id, lookups of
 * the selected node and highlighting all recurse depth-first through Children from the node they
 * are called on, usually the root.
 */
using System;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using MvvmFoundation.Wpf;
using System.Linq;

using EMViewerLib.DAL;

namespace EMViewerViewModel.ViewModel
{
  public class GcoTreeViewItemViewModel : ObservableObject
  {
    public Guid UniqueId { get; set; }

    readonly ObservableCollection<GcoTreeViewItemViewModel> _children;
    readonly GcoTreeViewItemViewModel _parent;
    bool _isSelected;
    bool _isExpanded;

    Messenger myMsg;

    /// <summary>
    /// Both highlight calls set the starting colours to White background and Black text, so the
    /// bound properties never start as null.
    /// </summary>
    protected GcoTreeViewItemViewModel(GcoTreeViewItemViewModel parent, IImageHandler inIH, Messenger msg)
    {
      _parent = parent;
      myMsg = msg;
      UniqueId = Guid.NewGuid();
      _children = new ObservableCollection<GcoTreeViewItemViewModel>();
      myImgHandler = inIH;
      TurnBackgroundHighlightOff();
      TurnForegroundHighlightOff();
    }

    /// <summary>
    /// UniqueId is never assigned here, so it keeps Guid.Empty and nodes built this way share that
    /// id; the image handler stays null.
    /// </summary>
    protected GcoTreeViewItemViewModel()
    {
      _parent = null;
      myMsg = null;
      _children = new ObservableCollection<GcoTreeViewItemViewModel>();
      TurnBackgroundHighlightOff();
      TurnForegroundHighlightOff();
    }
    protected IImageHandler GetImageHandler()
    {
      return myImgHandler;
    }
    public ObservableCollection<GcoTreeViewItemViewModel> Children
    {
      get
      {
        return _children;
      }
    }

    /// <summary>
    /// Empty by default; derived constructors call their override to fill Children.
    /// </summary>
    protected virtual void LoadChildren()
    {
    }


    public bool IsSelected
    {
      get
      {
        return _isSelected;
      }
      set
      {
        // Notifies only on a real change, so setting the same value raises no event.
        if (value != _isSelected)
        {
          _isSelected = value;
          RaisePropertyChanged("IsSelected");
        }
      }
    }

    /// <summary>
    /// Computed on every read from the runtime type: cost object and system folder nodes always
    /// report expanded, all others report collapsed.
    /// </summary>
    public bool IsExpanded
    {
      get
      {
        _isExpanded = false ;
        if(this is GcoCostObjectViewModel)
        {
          _isExpanded = true ;
        }
        if (this is GcoSystemFolderViewModel)
        {
          _isExpanded = true;
        }

        return _isExpanded;
      }
    }

    string backgroundColor;
    /// <summary>
    /// The private setter does nothing; the value changes only through the Turn...Highlight
    /// methods, which write the field and raise the notification.
    /// </summary>
    public string TBBackground
    {
      get { return this.backgroundColor; }
      private set { }
    }

    string foregroundColor;
    public string TBForeground
    {
      get { return this.foregroundColor; }
      private set { }
    }


    IImageHandler myImgHandler;

    /// <summary>
    /// Pre-order search: returns this node on a match, otherwise the first non-null result from the
    /// children in order, or null when no node in the subtree has the id.
    /// </summary>
    public GcoTreeViewItemViewModel GetTreeViewById(Guid Id)
    {
      if (this.UniqueId == Id)
      {
        return this;
      }
      GcoTreeViewItemViewModel selGraph = null;
      foreach (GcoTreeViewItemViewModel child in this.Children)
      {
        selGraph = child.GetTreeViewById(Id);
        if (selGraph != null)
          break;
      }

      return selGraph;
    }

    /// <summary>
    /// Returns the first selected node found in pre-order, so if several are selected only the
    /// topmost, earliest one is returned; null if none is.
    /// </summary>
    public GcoTreeViewItemViewModel GetSelectedGcoTreeView()
    {
      if (this.IsSelected)
      {
        return this;
      }

      GcoTreeViewItemViewModel graph = null;
      foreach (GcoTreeViewItemViewModel child in this.Children)
      {
        graph = child.GetSelectedGcoTreeView();
        if (graph != null)
        {
          break;
        }
      }
      return graph;
    }

    public GcoTreeViewItemViewModel GetParent()
    {
      return this._parent;
    }

    /// <summary>
    /// Follows the same pre-order search as GetTreeViewById.
    /// </summary>
    public GcoTreeViewItemViewModel GetGcoTreeviewById(Guid Id)
    {
      if (this.UniqueId == Id)
      {
        return this;
      }
      GcoTreeViewItemViewModel selGraph = null;
      foreach (GcoTreeViewItemViewModel child in Children)
      {
        selGraph = child.GetGcoTreeviewById(Id);
        if (selGraph != null)
          break;
      }

      return selGraph;
    }

    public void TurnBackgroundHighlightOn()
    {
      this.backgroundColor = "Blue";
      RaisePropertyChanged("TBBackground");
    }
    public void TurnBackgroundHighlightOff()
    {
      this.backgroundColor = "White";
      RaisePropertyChanged("TBBackground");
    }
    public void TurnForegroundHighlightOn()
    {
      this.foregroundColor = "White";
      RaisePropertyChanged("TBForeground");
    }
    public void TurnForegroundHighlightOff()
    {
      this.foregroundColor = "Black";
      RaisePropertyChanged("TBForeground");
    }


    /// <summary>
    /// Matches by UniqueId, not by reference, then recurses into every child, so a call on the root
    /// recolours the whole tree. For example, a list holding only the node with id X leaves that
    /// node Blue on White text and resets every other node to White with Black text.
    /// </summary>
    public void HightlightTree(List<GcoTreeViewItemViewModel> selectedElements)
    {
      if (selectedElements.Where(z => z.UniqueId == this.UniqueId).Count() > 0)
      {
        TurnBackgroundHighlightOn();
        TurnForegroundHighlightOn();
      }
      else
      {
        TurnBackgroundHighlightOff();
        TurnForegroundHighlightOff();
      }
      foreach (GcoTreeViewItemViewModel _sel in this.Children)
      {
        _sel.HightlightTree(selectedElements);
      }
    }
  }
}
