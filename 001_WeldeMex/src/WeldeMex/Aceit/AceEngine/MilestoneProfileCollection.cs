/*
 * Supplies the non-generic ICollection members for a collection of MilestoneProfile items, and
 * disposal for its nested Iterator. CopyTo drives GetEnumerator, casting each current item and
 * writing it into consecutive array slots from the given index. A finally block disposes the
 * enumerator even if a write fails. The Iterator points at the same native item sequence type that
 * MilestoneNotifier wraps, plus a native cursor. Disposing it calls ReleaseNative.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace WeldeMex.Aceit.AceEngine
{
    public partial class MilestoneProfileCollection : MilestoneNotifier, ICollection, IEnumerable<MilestoneProfile>
    {
        #region ICollection Members

        public virtual bool IsSynchronized
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Always false, so concurrent users must synchronize externally, for example by
                // locking SyncRoot.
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
                    MilestoneProfile temp = (MilestoneProfile)i.Current;
                    myArr.SetValue(temp, index);
                    ++index;
                }
            }
            finally
            {
                // The enumerator is typed as IEnumerator, so the as-cast finds its IDisposable
                // side before disposing.
                IDisposable d = i as IDisposable;
                if (null != d)
                    d.Dispose();
            }
        }

        #endregion

        public partial class Iterator : IEnumerator<MilestoneProfile>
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
                GC.SuppressFinalize(this);
            }
            #endregion

            unsafe private long m_CreateTime;
            unsafe private NativeItemSequence*
                m_Collection;
            unsafe private std.NativeItemSequenceCursor*
                m_Current;
            unsafe private bool IsFirstTime;

        }
    }

}
