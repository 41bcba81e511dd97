/*
 * Supplies the non-generic ICollection members for a collection of GroupSeed items, and disposal
 * for its nested Iterator. CopyTo walks the collection's own GetEnumerator and writes each item
 * into the target array at consecutive slots, starting at the given index. It disposes the
 * enumerator afterwards. The Iterator keeps raw pointers to a native record collection and a
 * native cursor. Disposing it calls ReleaseNative.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class GroupSeedCollection : GroupSeedNotifier, ICollection, IEnumerable<GroupSeed>
    {
        #region ICollection Members

        public virtual bool IsSynchronized
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Always false, so callers that share the collection across threads must lock
                // SyncRoot themselves.
                return false;
            }
        }

        public virtual object SyncRoot
        {
          get { return this; }
        }

        public  virtual void CopyTo(Array myArr, int index)
        {
            IEnumerator i = this.GetEnumerator();
            try
            {
                while (i.MoveNext())
                {
                    GroupSeed temp = (GroupSeed)i.Current;
                    myArr.SetValue(temp, index);
                    ++index;
                }
            }
            finally
            {
                // Runs even when SetValue throws partway, so the enumerator is still released.
                // Slots that were already filled stay written.
                IDisposable d = i as IDisposable;
                if (null != d)
                    d.Dispose();
            }
        }

        #endregion

        public partial class Iterator : IEnumerator<GroupSeed>
        {
            #region IDisposable Members

            protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
                if (disposing)
                {
                    ReleaseNative();
                }
            }

            public void Dispose()
            {
                this.Dispose(true);
                // Called after the explicit release so the garbage collector skips any finalizer
                // for this iterator.
                GC.SuppressFinalize(this);
            }
            #endregion

            unsafe private long m_CreateTime;
            unsafe private RawRecordAz*
                m_Collection;
            unsafe private RecordCollection.const_iterator*
                m_Current;
            unsafe private bool IsFirstTime;

        }
    }

}
