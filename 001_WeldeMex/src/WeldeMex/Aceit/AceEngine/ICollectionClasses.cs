/*
 * Declares three notifier base classes with the same shape. Each holds a protected raw pointer to
 * a different native record type, and each exposes a PropertyChanged event raised through a
 * protected helper that derived wrappers call.
 */
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
    public class NativeNotifier : INotifyPropertyChanged
    {
        protected unsafe RawRecordAs* m_InternalRef;

        #region Common property changed handling
        public virtual event PropertyChangedEventHandler PropertyChanged;

        protected virtual void raise_PropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            // Copies the handler into a local before the null check, so a subscriber removed on
            // another thread between the check and the call cannot cause a null invocation.
            PropertyChangedEventHandler PropChanged;
            PropChanged = this.PropertyChanged;
            if (PropChanged != null)
                PropChanged(sender, args);
        }
        #endregion
    };

    public class NotifyingEntry : INotifyPropertyChanged
    {
        protected unsafe RawRecordAu* m_InternalRef;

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

    public class GroupSeedNotifier : INotifyPropertyChanged
    {
        /// <summary>
        /// Uses the same native record type as the GroupSeedCollection iterator's collection
        /// pointer.
        /// </summary>
        protected unsafe RawRecordAz* m_InternalRef;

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
