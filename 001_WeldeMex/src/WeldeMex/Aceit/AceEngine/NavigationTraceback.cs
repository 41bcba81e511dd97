using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using WeldeMex.Aceit.Util;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// This little class is the wrapper that holds the instructions that were created by the indirect optimization algorithim
    /// that will tell us how to get to the targets eventually?  The results should also match the optimizer..
    /// </summary>
    public partial class NavigationTraceback : NotifyingRootBase, IDisposable
    {
        /*===============================================================================*/
        /*===============================================================================*/
        #region  Data Members

        /// <summary>
        /// This is the pointer to the native object 
        /// </summary>
        private IntPtr m_Traceback;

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
            // The traceback is linked exactly when m_IsPersonal is false.
            get { return !this.m_IsPersonal; }
        }

        /// <summary>
        /// Retrieves how many cycles we actually had before we ended up navigation...for this we need a traceback spreadsheet created
        /// </summary>
        /// <returns></returns>
        public int GetCycleCount()
        {
            // The count is read into a local first so the wrapper can be kept alive until after
            // the native call returns.
            int count = NativeEngine.NavigationTraceback_GetCycleCount(this.m_Traceback);
            GC.KeepAlive(this);
            return count;
        }


        /// <summary>
        /// Retrieves how many iterations that cycle took to end losing to a worse solution...targets were not reached.
        /// </summary>
        /// <param name="cycleIndex"></param>
        /// <returns></returns>
        public int GetIterationCount(int cycleIndex)
        {
            // cycleIndex is passed through unchecked, so its valid range is whatever the native
            // traceback accepts.
            int counti = NativeEngine.NavigationTraceback_GetIterationCount(this.m_Traceback, cycleIndex);
            GC.KeepAlive(this);
            return counti;
        }


        /// <summary>
        /// This gets a list of rows that were changed during the cycle
        /// </summary>
        /// <param name="cycleIndex"></param>
        /// <returns></returns>
        public List<int> GetRowNumberList(int cycleIndex)
        {
            List<int> alRows = new List<int>();
            int iter;
            int rowID;
            // The row count is fetched again from the native engine on every pass. A count of zero
            // yields an empty list.
            for (iter = 0; iter < NativeEngine.NavigationTraceback_GetRowCount(this.m_Traceback, cycleIndex); iter++)
            {
                rowID = NativeEngine.NavigationTraceback_GetRowNumberAt(this.m_Traceback, cycleIndex, iter);
                // Each stored number is the native value plus one, so a native 4 is reported as
                // row 5.
                alRows.Add(rowID + 1);
            }
            // Placed after the loop so it covers every native call made inside it.
            GC.KeepAlive(this);
            return alRows;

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
            // The native traceback is released only by an explicit Dispose; with disposing false
            // this does nothing.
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
