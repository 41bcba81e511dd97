/*
 * Both classes implement INotifyPropertyChanged with their own delegate field behind a custom
 * event, and derived classes fire it through the protected virtual raise_PropertyChanged. They
 * differ only in the unmanaged pointer type each keeps for subclasses.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace WeldeMex.Aceit.AceEngine
{
    public class ChangeNotifyingBase : INotifyPropertyChanged
    {
        protected unsafe NativeBaseObject* m_InternalRef;
        private PropertyChangedEventHandler m_PropertyChanged;

        public virtual event PropertyChangedEventHandler PropertyChanged
        {
            // Synchronized locks the instance, so concurrent add and remove calls cannot lose a
            // subscriber while the immutable delegate chain is rebuilt and stored back.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_PropertyChanged = (PropertyChangedEventHandler)Delegate.Combine(m_PropertyChanged, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_PropertyChanged = (PropertyChangedEventHandler)Delegate.Remove(m_PropertyChanged, value);
            }
        }

        protected virtual void raise_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Copying the field first means a removal on another thread between the null check and
            // the call cannot leave a null to invoke.
            PropertyChangedEventHandler handler = m_PropertyChanged;
            // With no subscribers the field is null and raising does nothing.
            if (handler != null)
            {
                handler(sender, e);
            }
        }

        public ChangeNotifyingBase()
        {
        }
    }

    public class ChangeNotifyingHandle : INotifyPropertyChanged
    {
        protected unsafe NativeHandleObject* m_InternalRef;
        private PropertyChangedEventHandler m_PropertyChanged;

        public virtual event PropertyChangedEventHandler PropertyChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                m_PropertyChanged = (PropertyChangedEventHandler)Delegate.Combine(m_PropertyChanged, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                m_PropertyChanged = (PropertyChangedEventHandler)Delegate.Remove(m_PropertyChanged, value);
            }
        }

        /// <summary>
        /// The sender is passed through as given, so it need not be this instance.
        /// </summary>
        protected virtual void raise_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            PropertyChangedEventHandler handler = m_PropertyChanged;
            if (handler != null)
            {
                handler(sender, e);
            }
        }

        public ChangeNotifyingHandle()
        {
        }
    }
}
