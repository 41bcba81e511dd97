using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using System.Runtime.InteropServices;
using WeldeMex.Aceit.Util;
namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// This class manages the many Cases that all relate to an AceContext object
    /// </summary>
    public partial class CaseInputsCollection : NotifyingNodeBase, ICollection, IDisposable, IEnumerable<CaseInputs>
    {
        /*===============================================================================*/
        /*===============================================================================*/
        #region  Data Members

        /// <summary>
        /// This is the pointer to the native object 
        /// </summary>
        private IntPtr m_Cases;

        /// <summary>
        /// Indicates if this is a personal package
        /// </summary>
        private bool m_IsPersonal;

        #endregion

        /*===============================================================================*/
        /*===============================================================================*/
        #region  Public Properties

        /// <summary>
        /// Indicates if it is linked
        /// </summary>
        public bool IsLinked
        {
            // The collection is linked exactly when m_IsPersonal is false, so linked and personal
            // never hold together.
            get { return !this.m_IsPersonal; }
        }

        #endregion

        /*===============================================================================*/
        /*===============================================================================*/
        #region  Public Methods


        /// <summary>
        /// This will add a Case into the collection using the id on the case
        /// </summary>
        /// <param name="CaseToAdd"></param>
        /// <returns></returns>
        public CaseInputs Add(CaseInputs CaseToAdd)
        {
            // Forwards to the two-argument overload with -1 as the second argument; callers
            // needing any other value must call that overload directly.
            return Add(CaseToAdd, -1);
        }


        /// <summary>
        /// This will Remove the Case from the collection with the edit ID
        /// </summary>
        /// <param name="CaseID"></param>
        public void Remove(int CaseID)
        {
            // Nothing is returned, so a caller cannot tell from this call whether CaseID was
            // present.
            NativeEngine.CaseManager_RemoveByID(m_Cases, CaseID);
            // Keeps this wrapper reachable until the native call returns, so collecting the
            // wrapper cannot release m_Cases while native code still uses it.
            GC.KeepAlive(this);
        }


        #endregion


        /*===============================================================================*/
        /*===============================================================================*/
        #region  Overrides


        /// <summary>
        /// Cannot guarantee synchronization with the collection..the connection object to the database
        /// is going to close and everything can toggle between the way it is stored  to the database
        /// and how it is maintained in the manager. Don't depend on this synchronization...even if you do, this way.
        /// </summary>
        public virtual bool IsSynchronized
        {
            // Always false, so callers sharing the collection across threads must lock on SyncRoot
            // themselves.
            get { return false; }
        }

        /// <summary>
        /// In the case of a lack of a synchronization object, this should be 'self' reference.
        /// </summary>
        public virtual object SyncRoot
        {
            // The collection is its own lock object, so any lock taken elsewhere on this instance
            // contends with locks on SyncRoot.
            get { return this; }
        }

        /// <summary>
        /// Copies the collection
        /// </summary>
        /// <param name="myArr"></param>
        /// <param name="index"></param>
        public virtual void CopyTo(System.Array myArr, int index)
        {
            // myArr must have room from index onward. With three cases and index 2, slots 2, 3 and
            // 4 are written. Nothing is checked first: SetValue throws on an out-of-range slot or
            // an unfitting element type, and slots written before that keep their values.
            IEnumerator iter = GetEnumerator();
            try
            {
                while (iter.MoveNext())
                {
                    CaseInputs base1 = (CaseInputs)iter.Current;
                    myArr.SetValue(base1, index);
                    index++;
                }
            }
            finally
            {
                // Runs even when the cast or SetValue throws, so the enumerator and any native
                // state it holds are released. Enumerators that are not IDisposable are skipped.
                IDisposable disposable = iter as IDisposable;
                if (disposable != null)
                    disposable.Dispose();
            }
        }


        /// <summary>
        /// This dispose function is the same as Close, only it is hooked into the .NET automated cleanup mechanisms.
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Native resources are released only by an explicit Dispose; with disposing false this
            // does nothing.
            if (disposing)
                DisposeUnmanagedResources();
        }

        /// <summary>
        /// Dispose function, hooks into the .NET environment
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            // Finalization is suppressed only after cleanup has run, so the runtime does not
            // finalize an object already released.
            GC.SuppressFinalize(this);
        }

        #endregion


        /*===============================================================================*/
        /*===============================================================================*/
        #region  Enumerators


        /// <summary>
        /// This class iterates the Case data objects inside this collection
        /// </summary>
        public partial class Iterator : IEnumerator<CaseInputs>
        {
            /*===============================================================================*/
            /*===============================================================================*/
            #region  Data Members

            /// <summary>
            /// Holds a time of creation for irregularity detection
            /// </summary>
            private long m_CreateTime;

            /// <summary>
            /// This is the native collection of pointers
            /// </summary>
            private IntPtr m_Collection;

            /// <summary>
            /// This is the native position of the current case id
            /// </summary>
            private IntPtr m_CurCaseID;

            /// <summary>
            /// This is the native ordered case list being iterated
            /// </summary>
            private IntPtr m_CaseList;

            /// <summary>
            /// Indicates whether this is being called for the first time since creating it.
            /// </summary>
            private bool IsFirstTime;

            #endregion


            /// <summary>
            /// The iterator holds native handles for the case list and the current position, so it
            /// must be disposed; CopyTo does this in its finally block.
            /// </summary>
            protected virtual void Dispose(bool disposing)
            {
                // Only explicit disposal releases the native handles; with disposing false nothing
                // happens.
                if (disposing)
                    DisposeUnmanagedResources();
            }

            /// <summary>
            /// Dispose function, hooks into the .NET environment
            /// </summary>
            public void Dispose()
            {
                this.Dispose(true);
                // Called after cleanup so the runtime does not finalize an iterator already
                // released.
                GC.SuppressFinalize(this);
            }

        }
        #endregion




    }
}
