/*
 * Gives subclasses a protected pointer to a native RawRecordAe record and a PropertyChanged event
 * whose handlers are combined under a lock on the instance. It also offers a static helper that
 * turns a count of seconds since the Unix epoch into a local DateTime.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine
{
    public class TimeConversionNotifier : INotifyPropertyChanged
    {
        protected unsafe RawRecordAe* m_InternalRef;

        private PropertyChangedEventHandler propertyChanged;

        public virtual event PropertyChangedEventHandler PropertyChanged
        {

            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                // Combine returns a new delegate, so a raise already in progress keeps the list it
                // read.
                this.propertyChanged = (PropertyChangedEventHandler)global::System.Delegate.Combine(this.propertyChanged, value);
            }

            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.propertyChanged = (PropertyChangedEventHandler)global::System.Delegate.Remove(this.propertyChanged, value);
            }
        }

        [global::System.Runtime.CompilerServices.SpecialName]
        protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
        {
            // The local copy stops a remove between the check and the call from leaving Invoke
            // working on null.
            PropertyChangedEventHandler handler = this.propertyChanged;

            if ((handler != null))
            {
                handler.Invoke(value0, value1);
            }
        }

        public static DateTime SecondsToTime(int Seconds)
        {
            DateTime r;
            // The base is midnight, 1 January 1970, UTC. Seconds are counted from that point, and
            // negative values give earlier times.
            DateTime timeBase = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
            r = timeBase.AddSeconds(Seconds);
            // The result is converted with this machine's time zone. For example, 86400 gives
            // 1970-01-02 00:00 UTC before that conversion.
            return r.ToLocalTime();
        }
    }

}
