using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class VariableCollection : ProductNotifier, ICollection, IEnumerable<Variable>
    {
        /// <summary>
        /// Gets a value indicating whether the collection is synchronized
        /// </summary>
        public virtual bool IsSynchronized
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets an object that can be used to synchronize access to the collection.
        /// </summary>
        public virtual object SyncRoot
        {
            get
            {
                return this;
            }
        }

        /// <summary>
        /// Copies the entire Aceit.AceEngine.VariableCollection to a compatible one-dimensional Array, starting at the specified index of the target array.
        /// </summary>
        /// <param name="myArr">The one-dimensional Array that is the destination of the elements copied from Aceit.AceEngine.VariableCollection. The Array must have zero-based indexing.</param>
        /// <param name="index">The zero-based index in array at which copying begins.</param>
        public virtual void CopyTo(System.Array myArr, int index)
        {
            // Copying walks the enumerator, so myArr needs room for every element from index
            // onward; if it runs short, SetValue throws after part of the array is already
            // written.
            System.Collections.IEnumerator e = this.GetEnumerator();
            try
            {
                while (e.MoveNext())
                {
                    Variable v = ((Variable)(e.Current));
                    myArr.SetValue(v, index);
                    index = index + 1;
                }
            }
            finally
            {
                // The enumerator is disposed in finally, so its native memory is released even
                // when a copy step throws.
                System.IDisposable disposable = e as System.IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }
        }

        public partial class Iterator : System.Collections.Generic.IEnumerator<Variable>
        {
            private unsafe HyperlinkRef* m_Collection;

            private unsafe ItemCollection.iterator* m_Current;

            /// <summary>
            /// Allocates a 16-byte native block and fills it from Source; if that fails, the block
            /// is freed before the exception leaves, so nothing leaks.
            /// </summary>
            public unsafe Iterator(HyperlinkRef* Source)
            {
                this.m_Collection = ((HyperlinkRef*)(global::Module1.@new(((ulong)(16)))));
                bool initSuccess = false;
                try
                {
                    this.m_Collection = (((this.m_Collection == null) ? null : global::Module1.ihq(this.m_Collection, Source)));
                    initSuccess = true;
                }
                finally
                {
                    if (!initSuccess)
                    {
                        global::Module1.delete(this.m_Collection, ((ulong)(16)));
                    }
                }
                // A null current position means enumeration has not started yet.
                this.m_Current = null;
                System.GC.KeepAlive(this);
            }

            /// <summary>
            /// Resets this enumerantor.
            /// </summary>
            public virtual unsafe void Reset()
            {
                HyperlinkRef* col = this.m_Collection;
                // A zero first word in the collection block marks it as invalidated, so an
                // enumerator that outlives its collection cannot be reset.
                if ((0 == (*((System.Int64*)(col))) ? true : false))
                {
                    throw new System.InvalidOperationException("Enumerator is older than variables collection.");
                }
                // Frees the native current position before clearing it, so resetting repeatedly
                // does not leak.
                global::Module1.delete(this.m_Current, 16);
                this.m_Current = null;
                System.GC.KeepAlive(this);
            }

            protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
            {
                if (disposing)
                {
                    this.omk();
                }
            }
            public void Dispose()
            {
                this.Dispose(true);
                // Finalization is suppressed because the native state has already been released.
                System.GC.SuppressFinalize(this);
            }
        }
    }

}
