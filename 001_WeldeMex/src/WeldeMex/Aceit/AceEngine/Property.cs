/*
 * Holds a native ChartAnchor pointer for subclasses and raises PropertyChanged notifications.
 */
using System.Runtime.CompilerServices;
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
    public class Property : INotifyPropertyChanged
    {
        protected unsafe ChartAnchor* m_InternalRef;
        public virtual event PropertyChangedEventHandler PropertyChanged;
        [SpecialName]
        protected virtual void raise_PropertyChanged ( object value0, PropertyChangedEventArgs value1 )
        {
            // Reading the event into a local first stops a handler removed between the check and
            // the call from causing a null invocation.
            PropertyChangedEventHandler value = PropertyChanged;
            if( value != null )
            {
                value( value0, value1 );
            }
        }
    }
}
