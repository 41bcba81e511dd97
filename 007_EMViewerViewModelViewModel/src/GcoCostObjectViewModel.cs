/*
 * Tree node for one cost object, built recursively. Its constructor loads the children at once,
 * adding every activity first and then every child cost object, each with this node as parent and
 * the same image handler and messenger. The whole subtree below a cost object is therefore created
 * when the top node is constructed.
 */
using MvvmFoundation.Wpf;
using EMViewerLib.Domain;
using EMViewerLib.DAL;
using System.Collections.Generic;

namespace EMViewerViewModel.ViewModel
{
    public class GcoCostObjectViewModel : GcoTreeViewItemViewModel
    {
        private readonly GCOTreeCostObject _node;
        private Messenger myMsg;

        public GcoCostObjectViewModel(GCOTreeCostObject node, GcoTreeViewItemViewModel parent, IImageHandler inIH, Messenger msg)
            : base(parent, inIH, msg)
        {
            _node = node;
            myMsg = msg;
            this.LoadChildren();
        }

        /// <summary>
        /// Leaves _node null, so the name, image and child-loading members need the other
        /// constructor.
        /// </summary>
        public GcoCostObjectViewModel()
            : base(null, null, null)
        {
            _node = null;
            myMsg = null;
        }

        public string Name
        {
            get { return _node.Name; }
        }

        public string InternalName
        {
            get { return _node.InternalName; }
        }

        /// <summary>
        /// Returns raw image bytes that the image handler looks up by the node's InternalName. The
        /// activity node instead returns a fixed path string.
        /// </summary>
        public byte[] ImageName
        {
            get { return GetImageHandler().GetImageData(_node.InternalName); }
        }

        // loads the activities first, then the child cost objects
        protected override void LoadChildren()
        {
            IEnumerable<GCOTreeActivity> act_list = _node.GetActs();
            foreach (GCOTreeActivity aa in act_list)
            {
                GcoActivityViewModel gavm = new GcoActivityViewModel(aa, this, GetImageHandler(),myMsg);
                Children.Add(gavm);
            }

            IEnumerable<GCOTreeCostObject> child_list = _node.GetChildNodes();
            foreach (GCOTreeCostObject child in child_list)
            {
                GcoCostObjectViewModel node = new GcoCostObjectViewModel(child, this, GetImageHandler(), myMsg);
                Children.Add(node);
            }
        }
    }
}
