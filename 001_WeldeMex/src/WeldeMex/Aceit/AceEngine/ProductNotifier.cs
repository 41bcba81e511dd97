/*
 * Gives subclasses a protected pointer to a native HyperlinkRef and implements
 * INotifyPropertyChanged. The add and remove accessors swap a multicast delegate while locked on
 * the instance, and raise_PropertyChanged calls the current subscribers with a sender and
 * arguments supplied by the subclass.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine
{
    public class ProductNotifier : INotifyPropertyChanged
    {
        protected unsafe HyperlinkRef* m_InternalRef;

        private PropertyChangedEventHandler propertyChanged;

        public virtual event PropertyChangedEventHandler PropertyChanged
        {

            // Synchronized on instance accessors locks on this object, so an add and a remove on
            // it run one at a time.
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.propertyChanged = (PropertyChangedEventHandler)global::System.Delegate.Combine(this.propertyChanged, value);
            }

            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                // Removing a handler that was never added leaves the list as it was, and removing
                // the last one sets it to null.
                this.propertyChanged = (PropertyChangedEventHandler)global::System.Delegate.Remove(this.propertyChanged, value);
            }
        }

        [global::System.Runtime.CompilerServices.SpecialName]
        protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
        {
            // The local copy ensures the null test and the call see the same delegate, even if a
            // remove runs between them.
            PropertyChangedEventHandler handler = this.propertyChanged;

            if ((handler != null))
            {
                handler.Invoke(value0, value1);
            }
        }
    }

}
