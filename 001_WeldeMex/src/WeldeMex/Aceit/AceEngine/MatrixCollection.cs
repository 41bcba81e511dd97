/*
 * Supplies the non-generic ICollection members for a collection of Matrix items, and disposal for
 * its nested Iterator. CopyTo enumerates through GetEnumerator and stores each item into the array
 * at index, index+1 and so on. It disposes the enumerator in a finally block. The Iterator holds
 * raw pointers to a native item list and a cursor into it. Dispose(true) calls ReleaseNative and
 * then suppresses finalization.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class MatrixCollection : MatrixNotifier, ICollection, IEnumerable<Matrix>
    {
        #region ICollection Members

        public virtual bool IsSynchronized
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Always false; callers that need thread safety must lock on SyncRoot, which is
                // the collection itself.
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
                    Matrix temp = (Matrix)i.Current;
                    // Array.SetValue throws if the array is too short or of an incompatible
                    // element type. Items copied before that point remain in the array.
                    myArr.SetValue(temp, index);
                    ++index;
                }
            }
            finally
            {
                IDisposable d = i as IDisposable;
                if (null != d)
                    d.Dispose();
            }
        }

        #endregion

        public partial class Iterator : IEnumerator<Matrix>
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
            unsafe private NativeItemList*
                m_Collection;
            unsafe private std.NativeItemListCursor*
                m_Current;
            unsafe private bool IsFirstTime;

        }
    }

}
