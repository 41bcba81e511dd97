using System;
using System.Linq;
using System.Security.Cryptography;
using WeldeMex.Aceit.Util;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// This class is a collection of the configurations for every case in the case manager, fairly direct manipulation methods.
    /// </summary>
    public partial class CaseConfigurationCollection : CaseConfigurationList, IDisposable
    {
        /*===============================================================================*/
        /*===============================================================================*/
        #region  Data Members

        /// <summary>
        /// This is the pointer to the native object 
        /// </summary>
        private IntPtr m_Configs;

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
        /// This will remove the configuration from the collection with this id #.
        /// </summary>
        /// <param name="ConfigID"></param>
        public void Remove(int ConfigID)
        {
            // Nothing is returned, so a caller cannot tell from this call whether ConfigID
            // existed.
            NativeEngine.ConfigManager_Remove(this.m_Configs, ConfigID);
            // Keeps this wrapper reachable until the native removal returns, so m_Configs cannot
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
            // Only an explicit Dispose frees the native configurations; with disposing false this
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
            // Suppressed after cleanup so the runtime does not finalize an object already
            // released.
            GC.SuppressFinalize(this);
        }

        #endregion




    }
}
