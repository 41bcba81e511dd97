/*
 * Tree node for one activity in the cost-object tree, showing its name and a fixed activity icon
 * path. The main constructor immediately creates a child node for every resource the activity
 * returns, passing on the same image handler and messenger. The parameterless constructor leaves
 * the activity null, so Name, InternalName and LoadChildren cannot be used on such an instance.
 */
using MvvmFoundation.Wpf;
using EMViewerLib.Domain;
using EMViewerLib.DAL;
using System.Collections.Generic;

namespace EMViewerViewModel.ViewModel
{
    public class GcoActivityViewModel : GcoTreeViewItemViewModel
    {
        private GCOTreeActivity _act;
        private Messenger myMsg;

        public GcoActivityViewModel(GCOTreeActivity act, GcoCostObjectViewModel parent, IImageHandler inIHm, Messenger msg)
            : base(parent, inIHm, msg)
        {
            _act = act;
            myMsg = msg;
            this.LoadChildren();
        }

        public GcoActivityViewModel()
            : base(null, null, null)
        {
            _act = null;
            myMsg = null;
        }

        public string Name
        {
            get { return _act.Name; }
        }

        public string InternalName
        {
            get { return _act.InternalName; }
        }

        // use this for source
        public string ImageName
        {
            get { return @"Images\Activity.png"; }
        }

        // loads the resource nodes of this activity
        protected override void LoadChildren()
        {
            IEnumerable<GCOTreeResource> act_list = _act.GetResources();
            foreach (GCOTreeResource res in act_list)
            {
                GcoResourceViewModel grvm = new GcoResourceViewModel(res, this, GetImageHandler(), myMsg);
                Children.Add(grvm);
            }
        }
    }
}
