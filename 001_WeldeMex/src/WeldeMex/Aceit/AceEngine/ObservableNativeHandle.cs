/*
 * Gives subclasses a raw SheetCellRange pointer; notification goes through the protected
 * RaisePropertyChanged, which subclasses must call with their own sender and arguments.
 */
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
    public class ObservableNativeHandle : INotifyPropertyChanged
    {
        protected unsafe SheetCellRange* m_InternalRef;

        public virtual event PropertyChangedEventHandler PropertyChanged;

        protected virtual void RaisePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // A local copy makes the null check and the call use the same delegate.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
                handler(sender, e);
        }

        public ObservableNativeHandle()
        {
        }
    }
}
