/*
 * Gives subclasses a raw SheetRowRange pointer and raises PropertyChanged, with this object as
 * sender, whenever OnPropertyChanged is called with a property name.
 */
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
    public class NotifyingNativeHandle : INotifyPropertyChanged
    {
        protected unsafe SheetRowRange* m_InternalRef;

        public virtual event PropertyChangedEventHandler PropertyChanged;

        protected virtual void RaisePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // A local copy makes the null check and the call use the same delegate, even if a
            // handler is removed in between.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
                handler(sender, e);
        }

        public void OnPropertyChanged(string info)
        {
            RaisePropertyChanged(this, new PropertyChangedEventArgs(info));
        }

        public NotifyingNativeHandle()
        {
        }
    }
}
