using System;
using System.Security.Cryptography;
using WeldeMex.Aceit.Util;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// This class is a case results collection, which is the results for one case (one each year)
    /// </summary>
    public partial class CaseResultsCollection : ResultsList, IDisposable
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
        /// This clears the collection
        /// </summary>
        public void Clear()
        {
            // Empties the native per-year results for this one case; the wrapper and its pointer
            // stay usable afterwards.
            NativeEngine.CaseResults_Clear(this.m_ResultsList);
            // Keeps this wrapper reachable until the native clear returns, so m_ResultsList cannot
            // be released mid-call.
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
            // Only an explicit Dispose frees the native list; with disposing false nothing is
            // released.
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
