/*
 * Wraps unmanaged raw records in managed classes that raise property-change notifications, and
 * exposes a column collection that can be copied into an array and walked by a disposable
 * iterator. Each notifying base keeps a pointer to its raw record for derived types, and the
 * iterator holds the collection's record pointer plus a key-collection position.
 */
#pragma warning disable

using System;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using global::WeldeMex.Aceit.AcesFile;


namespace WeldeMex.Aceit.AceEngine
{
    public class NotifyObject : INotifyPropertyChanged
    {
        protected unsafe RawRecordAh* m_InternalRef;
        
        protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
        {
            // Copying the event to a local first means a handler removed between the null check
            // and the call cannot cause a null invocation.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(value0, value1);
            }
        }
        
        public virtual event PropertyChangedEventHandler PropertyChanged;
    }

    public class NotifyBase : INotifyPropertyChanged
    {
        protected unsafe RawRecordAi* m_InternalRef;
        
        protected virtual void raise_PropertyChanged(object value0, PropertyChangedEventArgs value1)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(value0, value1);
            }
        }
        
        public virtual event PropertyChangedEventHandler PropertyChanged;
    }

    public partial class ColumnCollection : NotifyBase, ICollection, IEnumerable, IEnumerable<Column>
    {
        public virtual int Count { get; }
        public virtual object SyncRoot { get { return this; } }
        public virtual bool IsSynchronized { [return: MarshalAs(UnmanagedType.U1)] get { return false; } }
        
        /// <summary>
        /// Walks the collection's own enumerator and stores each column in consecutive slots from
        /// index; with index 2 and three columns, slots 2, 3 and 4 are filled. SetValue throws if
        /// the array runs out first.
        /// </summary>
        public virtual void CopyTo(Array myArr, int index)
        {
            foreach (Column column in this)
            {
                myArr.SetValue(column, index);
                index++;
            }
        }

        public partial class Iterator : IEnumerator<Column>
        {
            public virtual Column Current { get; }
            object IEnumerator.Current { get; }

            private long m_CreateTime;
            private unsafe RawRecordAi* m_Collection;
            private unsafe KeyCollection.iterator* m_Current;
            private bool IsFirstTime;
            
            protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool A_0)
            {
                // Only a call with true releases the iterator; false does nothing.
                if (A_0)
                {
                    ReleaseIterator();
                }
            }

            public void Dispose()
            {
                Dispose(true);
                // Tells the runtime not to finalize this object, since its cleanup has already
                // run.
                GC.SuppressFinalize(this);
            }
        }
    }
}
