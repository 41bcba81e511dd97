/*
 * Base class that holds a raw pointer to a native item sequence and raises PropertyChanged for
 * derived wrappers. The handler is copied to a local before being invoked.
 */
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
    public class MilestoneNotifier : INotifyPropertyChanged
    {
        protected unsafe NativeItemSequence* m_InternalRef;

        #region Common property changed handling
        public virtual event PropertyChangedEventHandler PropertyChanged;

        protected virtual void raise_PropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            PropertyChangedEventHandler PropChanged;
            PropChanged = this.PropertyChanged;
            if (PropChanged != null)
                PropChanged(sender, args);
        }
        #endregion
    };
}
