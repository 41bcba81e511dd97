/*
 * Two independent classes implement INotifyPropertyChanged over a private delegate field that
 * holds every subscribed handler. Subscribing and unsubscribing go through synchronized event
 * accessors, and raising reads the field once before invoking it. NotifyingModel adds
 * OnPropertyChanged, which passes itself as the sender.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// Custom property changed event holder and operator. 
    /// </summary>
    public class ObservableBase : INotifyPropertyChanged
    {
        #region data 

        protected unsafe ViewportRect* m_InternalRef;
        private PropertyChangedEventHandler propertyChangedHandler;

        #endregion

        #region event stuff
        #region public interface

        /// <summary>
        /// Synchronized accessors lock on this instance, so concurrent add and remove calls run one
        /// at a time; adding one handler twice makes it run twice, and each remove drops one
        /// occurrence.
        /// </summary>
        public virtual event PropertyChangedEventHandler PropertyChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                propertyChangedHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                propertyChangedHandler -= value;
            }
        }

        #endregion
        #region protected interface

        /// <summary>
        /// The sender and arguments are passed through unchanged, and nothing happens when there
        /// are no subscribers.
        /// </summary>
        protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
        {
            // Reading the field into a local keeps a concurrent remove from emptying the delegate
            // between the null check and the call.
            var v0 = propertyChangedHandler;
            if (v0 != default(PropertyChangedEventHandler))
            {
                v0(value0, value1);
            }
        }

        #endregion
        #endregion
    }


    /// <summary>
    /// Simple Property Changed Event holder.
    /// </summary>
    public class NotifyingModel : INotifyPropertyChanged
    {

        private PropertyChangedEventHandler propertyChangedHandler;
        /// <summary>
        /// This uses the same synchronized add and remove pattern as ObservableBase.
        /// </summary>
        public virtual event PropertyChangedEventHandler PropertyChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                propertyChangedHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                propertyChangedHandler -= value;
            }
        }
        protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
        {
            var v0 = propertyChangedHandler;
            if (v0 != default(PropertyChangedEventHandler))
            {
                v0(value0, value1);
            }
        }

        #region data 

        protected unsafe RawRecordAq* m_InternalRef;

        /// <summary>
        /// A null or empty name is accepted and, by convention, means all properties changed.
        /// </summary>
        public void OnPropertyChanged(string info)
        {
           raise_PropertyChanged(this, new PropertyChangedEventArgs(info));
        }

        #endregion

      
    }
}
