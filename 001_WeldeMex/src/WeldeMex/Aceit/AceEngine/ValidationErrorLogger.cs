using System;

namespace WeldeMex.Aceit.AceEngine {
    /// <summary>
    /// A validation error logger in .NET language
    /// </summary>
    public partial class ValidationErrorLogger : ObservableNativeRecord, IDisposable {
        private unsafe TValidationErrorLogger* m_Logger;

        /// <summary>
        /// Gets whether an error with the given code was logged for an item
        /// </summary>
        /// <param name="ErrCode">The error code</param>
        /// <param name="ItemNumber">The item number</param>
        /// <returns>True if the error was logged</returns>
        public unsafe bool HasError(int ErrCode, int ItemNumber) {
            // The code and item number go to the engine unchanged; the answer reflects only what
            // the native logger holds at call time.
            bool ret = TICEInflator.InflatorFFI.ValidationErrorLoggerFFI.HasError(m_Logger, ErrCode, ItemNumber);
            // Keeps the wrapper reachable until the query returns, so m_Logger cannot be released
            // partway through it.
            GC.KeepAlive(this);
            return ret;
        }

		/// <summary>
		/// Releases the unmanaged resources used by this object and
		/// optionally disposes the managed resources.
		/// </summary>
		/// <param name="disposing">Whether disposing was called</param>
		protected virtual void Dispose(bool disposing) {
			if (disposing) {
				// Only an explicit Dispose releases the native logger.
				ReleaseHandle();
			}

		}

		#region IDispose implementation
		/// <summary>
		/// Releases all resources used by this object.
		/// </summary>
		public void Dispose() {
			Dispose(disposing: true);
			GC.SuppressFinalize(obj: this);
		}

		#endregion
    }
}
