/*
 * Exposes the error collection through non-generic ICollection, filling arrays by walking its own
 * enumerator. It also nests an Iterator whose disposing path calls ofs. Neither SyncRoot nor
 * IsSynchronized adds any locking.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class AceErrorCollection : NotifyingNativeObject, ICollection, IEnumerable, IEnumerable<AceError>
    {
        public virtual bool IsSynchronized
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Callers that lock SyncRoot lock this collection object itself.
        /// </summary>
        public virtual object SyncRoot
        {
            get
            {
                return this;
            }
        }

        public virtual void CopyTo(Array myArr, int index)
        {
            // Errors go to index, index+1 and so on; with index 2 and three errors, slots 2 to 4
            // are filled. SetValue throws when the array is too short, and the enumerator is still
            // disposed.
            IEnumerator enumerator = GetEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    AceError error = (AceError)enumerator.Current;
                    myArr.SetValue(error, index);
                    index++;
                }
            }
            finally
            {
                IDisposable disposable = enumerator as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
        }

        public partial class Iterator : IEnumerator<AceError>
        {
            private long m_CreateTime;
            private unsafe RawRecordAn* m_Collection;
            private unsafe std.TreeIterator* m_Current;
            private bool IsFirstTime;

            protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
                // ofs runs only when disposing is true.
                if (disposing)
                {
                    ofs();
                }
            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }
        }
    }
}
