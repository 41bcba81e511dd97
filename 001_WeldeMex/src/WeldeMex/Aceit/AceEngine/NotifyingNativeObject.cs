/*
 * Base class for native-backed objects that raise PropertyChanged. It keeps a RawRecordAn pointer
 * in m_InternalRef for derived classes.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace WeldeMex.Aceit.AceEngine
{
    public class NotifyingNativeObject : INotifyPropertyChanged
    {
        protected unsafe RawRecordAn* m_InternalRef;

        private PropertyChangedEventHandler propertyChanged;

        public virtual event PropertyChangedEventHandler PropertyChanged
        {
            // Synchronized locks this instance, so concurrent add and remove calls apply their
            // delegate updates one at a time.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                propertyChanged = (PropertyChangedEventHandler)Delegate.Combine(propertyChanged, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                propertyChanged = (PropertyChangedEventHandler)Delegate.Remove(propertyChanged, value);
            }
        }

        [SpecialName]
        protected virtual void raise_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The local copy means a remove that races after the null check cannot leave a null
            // delegate to invoke.
            PropertyChangedEventHandler handler = propertyChanged;
            if (handler != null)
            {
                handler(sender, e);
            }
        }

        public NotifyingNativeObject()
        {
        }
    }
}
