/*
 * Base class holding a raw pointer to a native record. It raises PropertyChanged through a
 * protected helper that copies the handler before invoking it. OnPropertyChanged lets any caller
 * raise a notification for a given property name.
 */
using System;
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
    public class NotifyingRecord : INotifyPropertyChanged
    {
        protected unsafe RawRecordAy* m_InternalRef;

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

        public void OnPropertyChanged(String info)
        {
            this.raise_PropertyChanged(this, new PropertyChangedEventArgs(info));
        }
    };
}
