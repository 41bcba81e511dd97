using System;
using System.Linq;
using System.Security.Cryptography;
using System.Runtime.InteropServices;
using WeldeMex.Aceit.Util;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// This class is a results collection manager, which holds one case's results per year (all advance years can be here if attached).
    /// </summary>
    public partial class ResultsCollection : CaseResultsList, IDisposable
    {
        /*===============================================================================*/
        /*===============================================================================*/
        #region  Data Members

        /// <summary>
        /// This is the pointer to the native object 
        /// </summary>
        private IntPtr m_ResultsList;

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
            // The collection is linked exactly when m_IsPersonal is false.
            get { return !this.m_IsPersonal; }
        }

        #endregion

        /*===============================================================================*/
        /*===============================================================================*/
        #region  Public Methods

        /// <summary>
        /// This will get the latest 'out of date' result for the results
        /// </summary>
        /// <returns></returns>
        public Results GetLatestResult()
        {
            // A null native pointer means there is no result, and the caller gets null rather than
            // an empty Results.
            IntPtr results = NativeEngine.Results_GetLatestResult(this.m_ResultsList);
            if (results == (IntPtr)NativeMemory.NULL)
            {
                // Called in both branches so the wrapper stays reachable until the native call has
                // returned.
                GC.KeepAlive(this);
                return null;
            }
            else
            {
                GC.KeepAlive(this);
                // Each call builds a new Results wrapper around the returned pointer.
                return new Results(results);
            }
        }


        /// <summary>
        /// This will find case results by case id #
        /// </summary>
        /// <param name="CaseID"></param>
        /// <returns></returns>
        public CaseResultsCollection Find(int CaseID)
        {
            // Returns null when no results exist for CaseID. A hit yields a new
            // CaseResultsCollection wrapper on every call.
            IntPtr results = NativeEngine.ResultList_Find(this.m_ResultsList, CaseID);
            if (results == (IntPtr)NativeMemory.NULL)
            {
                GC.KeepAlive(this);
                return null;
            }
            else
            {
                GC.KeepAlive(this);
                return new CaseResultsCollection(results);
            }
        }

        /// <summary>
        /// This will remove a case results collection from the collection entirely by case id
        /// </summary>
        /// <param name="CaseID"></param>
        public void Remove(int CaseID)
        {
            // Nothing is returned, so a caller cannot tell whether CaseID was present.
            NativeEngine.Results_Remove(this.m_ResultsList, CaseID);
            GC.KeepAlive(this);
        }


        /// <summary>
        /// Clears the collection
        /// </summary>
        public void Clear()
        {
            // Clears the results of every case, unlike Remove, which affects only one case id.
            NativeEngine.Results_Clear(this.m_ResultsList);
            GC.KeepAlive(this);
        }


        /// <summary>
        /// This will indicate this collection is out of sync with the server
        /// and should not be trusted.
        /// </summary>
        /// <param name="CaseID"></param>
        public void SetOutOfDate(int CaseID)
        {
            // Marks only the results for CaseID; results for other cases are left as they are.
            NativeEngine.Results_SetOutOfDate(this.m_ResultsList, CaseID);
            GC.KeepAlive(this);
        }



        #endregion


        /*===============================================================================*/
        /*===============================================================================*/
        #region  Overrides

        /// <summary>
        /// This dispose function is the same as Close, only it is hooked into the .NET automated cleanup mechanisms.
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Native resources are released only by an explicit Dispose; with disposing false
            // nothing happens.
            if (disposing)
                DisposeUnmanagedResources();
        }

        /// <summary>
        /// Dispose function, hooks into the .NET environment
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            // Suppressed after cleanup so the runtime does not finalize an object already
            // released.
            GC.SuppressFinalize(this);
        }
        #endregion




    }
}
