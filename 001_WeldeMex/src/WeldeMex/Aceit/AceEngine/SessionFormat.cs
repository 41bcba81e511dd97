using System;
using System.Security.Cryptography;
using WeldeMex.Aceit.Util;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// This class is the container for how to format the numbers used in AceEngine
    /// </summary>
    public partial class SessionFormat : NotifyingEntryBase, IDisposable
    {
        /*===============================================================================*/
        /*===============================================================================*/
        #region  Data Members

        /// <summary>
        /// This is the pointer to the native object 
        /// </summary>
        private IntPtr m_Formatter;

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
            // The formatter is linked exactly when m_IsPersonal is false.
            get { return !this.m_IsPersonal; }
        }


        /// <summary>
        /// Write-only: the value goes straight to the native formatter and cannot be read back
        /// through this wrapper.
        /// </summary>
        public bool HasRiskConfidence
        {
            set
            {
                NativeEngine.AceSessionFormat_SetRiskConfidence(m_Formatter, value);
                // Keeps this wrapper reachable until the native setter returns, so m_Formatter
                // stays valid during the call.
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// This is used for making sure the session format is conistent with how the database is storing the numbers
        /// </summary>
        public bool IsUsingEuropeanNotation
        {
            // Write-only like HasRiskConfidence; the current setting cannot be read back here.
            set
            {
                NativeEngine.AceSessionFormat_SetEuropean(m_Formatter, value);
                GC.KeepAlive(this);
            }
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
            // Native formatting state is released only by an explicit Dispose; with disposing
            // false nothing happens.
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
