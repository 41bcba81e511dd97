namespace Melnoro.Util
{
	using System;
	using System.Text;
	using System.Runtime.InteropServices;

	public class LoggerWrapper : IPHXLogger, IDisposable
	{
		#region Fields

		/// <summary>
		/// The logger is held as object and cast to ILogger on each call. A cast failure is
		/// swallowed by the public callers' catch blocks.
		/// </summary>
		private object logger;
		private bool disposed = false;

		#endregion

		#region Constructors

		/// <summary>
		/// The logger stays null until initializeLogger is called, so every call does nothing until
		/// then.
		/// </summary>
		public LoggerWrapper()
		{
		}

		public LoggerWrapper(ModelCenter.IModelCenter mc)
		{
			// Construction never throws for a missing logger; failure only leaves logger null.
			initializeLogger(mc);
		}

		#endregion

		/// <summary>
		/// Initializes the logger.
		/// </summary>
		/// <param name="mc">The mc.</param>
		public void initializeLogger(ModelCenter.IModelCenter mc)
		{
			try {
				// getLogger throws when the plug-in runs outside the host. The catch leaves logger
				// null, so the wrapper stays usable as a silent logger.
				_checkForLogger(mc);  // may throw an exception
			}
			catch (Exception) {
				// don't worry if there isn't a logger
				logger = null;
			}
		}

		/// <summary>
		/// We are expecting an exception if we try to get a logger on a non-ModelCenter process, so pull this
		/// call into its own method to we remove the warning on a process error.
		/// </summary>
		/// <param name="modelCenter"></param>
		private void _checkForLogger(ModelCenter.IModelCenter modelCenter)
		{
			logger = modelCenter.getLogger();
		}

		/// <summary>
		/// Traces the specified message.
		/// </summary>
		/// <param name="message">The message.</param>
		public void trace(string message)
		{
			if (logger != null) {
				try {
					_trace(message);
				}
				catch (Exception) {
				}
			}
		}

		/// <summary>
		/// The helper can throw from the cast or from the host call. trace catches and discards
		/// both, so logging never disturbs the caller.
		/// </summary>
		private void _trace(string message)
		{
			((ModelCenter.ILogger)logger).trace(message);		
		}

		/// <summary>
		/// Debugs the specified message.
		/// </summary>
		/// <param name="message">The message.</param>
		public void debug(string message)
		{
			if (logger != null) {
				try {
					_debug(message);
				}
				catch (Exception) {
				}
			}
		}

		private void _debug(string message)
		{
			((ModelCenter.ILogger)logger).debug(message);		
		}

		/// <summary>
		/// Errors the specified message.
		/// </summary>
		/// <param name="message">The message.</param>
		public void error(string message)
		{
			if (logger != null) {
				try {
					_error(message);
				}
				catch (Exception) {
				}
			}
		}

		private void _error(string message)
		{
			((ModelCenter.ILogger)logger).error(message);		
		}

		/// <summary>
		/// Infoes the specified message.
		/// </summary>
		/// <param name="message">The message.</param>
		public void info(string message)
		{
			if (logger != null) {
				try {
					_info(message);
				}
				catch (Exception) {
				}
			}
		}

		private void _info(string message)
		{
			((ModelCenter.ILogger)logger).info(message);		
		}

		/// <summary>
		/// Warns the specified message.
		/// </summary>
		/// <param name="message">The message.</param>
		public void warn(string message)
		{
			if (logger != null) {
				try {
					_warn(message);
				}
				catch (Exception) {
				}
			}
		}

		private void _warn(string message)
		{
			((ModelCenter.ILogger)logger).warn(message);		
		}

		/// <summary>
		/// Determines whether [is trace enabled].
		/// </summary>
		/// <returns>
		/// 	<c>true</c> if [is trace enabled]; otherwise, <c>false</c>.
		/// </returns>
		public bool isTraceEnabled()
		{
			// The result defaults to false when there is no logger or the query fails. Callers can
			// then skip building expensive messages.
			bool trace = false;
			if (logger != null) {
				try {
					trace = _isTraceEnabled();
				}
				catch (Exception){
				}
			}
			return trace;
		}

		private bool _isTraceEnabled()
		{
			return ((ModelCenter.ILogger)logger).isTraceEnabled();			
		}

		/// <summary>
		/// Determines whether [is debug enabled].
		/// </summary>
		/// <returns>
		/// 	<c>true</c> if [is debug enabled]; otherwise, <c>false</c>.
		/// </returns>
		public bool isDebugEnabled()
		{
			bool debug = false;
			if (logger != null) {
				try {
					debug = _isDebugEnabled();
				}
				catch (Exception){
				}
			}
			return debug;
		}

		private bool _isDebugEnabled()
		{
			return ((ModelCenter.ILogger)logger).isDebugEnabled();			
		}

		/// <summary>
		/// Determines whether [is error enabled].
		/// </summary>
		/// <returns>
		/// 	<c>true</c> if [is error enabled]; otherwise, <c>false</c>.
		/// </returns>
		public bool isErrorEnabled()
		{
			bool error = false;
			if (logger != null) {
				try {
					error = _isErrorEnabled();
				}
				catch (Exception){
				}
			}
			return error;
		}

		private bool _isErrorEnabled()
		{
			return ((ModelCenter.ILogger)logger).isErrorEnabled();			
		}

		/// <summary>
		/// Determines whether [is info enabled].
		/// </summary>
		/// <returns>
		/// 	<c>true</c> if [is info enabled]; otherwise, <c>false</c>.
		/// </returns>
		public bool isInfoEnabled()
		{
			bool info = false;
			if (logger != null) {
				try {
					info = _isInfoEnabled();
				}
				catch (Exception){
				}
			}
			return info;
		}

		private bool _isInfoEnabled()
		{
			return ((ModelCenter.ILogger)logger).isInfoEnabled();			
		}

		/// <summary>
		/// Determines whether [is warn enabled].
		/// </summary>
		/// <returns>
		/// 	<c>true</c> if [is warn enabled]; otherwise, <c>false</c>.
		/// </returns>
		public bool isWarnEnabled()
		{
			bool warn = false;
			if (logger != null) {
				try {
					warn = _isWarnEnabled();
				}
				catch (Exception){
				}
			}
			return warn;
		}

		private bool _isWarnEnabled()
		{
			return ((ModelCenter.ILogger)logger).isWarnEnabled();	
		}

		/// <summary>
		/// Formats an exception - given a string and an exception, it returns the
		/// string with the exception message and stack trace appended.
		/// </summary>
		/// <param name="message">message string</param>
		/// <param name="e">exception we are logging</param>
		/// <returns>formatted output string</returns>
		private string _formatExceptionMessage(string message, Exception e)
		{
			// For example, "Solve failed" plus an exception gives "Solve failed", a newline, then
			// the message and stack lines from StringFromException.
			return message + Environment.NewLine + StringFromException(e);
		}


		/// <summary>
		/// Gets the string (message and stack trace) from an exception
		/// </summary>
		/// <param name="e">the exception</param>
		/// <returns>string with the message and stack trace</returns>
		private string StringFromException(Exception e)
		{
		
			StringBuilder sb = new StringBuilder();

			// get the full stack if we are reporting an inner exception
			for (Exception ex = e; ex != null; ex = ex.InnerException)
			{
				// message
				sb.AppendLine(ex.Message);
				// StackTrace is null for an exception that was never thrown, which appends just an
				// empty line. A null e makes the loop skip and return an empty string.
				sb.AppendLine(ex.StackTrace);				
			}
			return sb.ToString();
		}


		/// <summary>
		/// Traces the specified message.
		/// </summary>
		/// <param name="message">The message.</param>
		/// <param name="e">Exception associated with the trace</param>
		/// <remarks>
		/// This function will write out the formatted string with the message, exception
		/// message, and stack trace <term>Use this to log exceptions</term>
		/// </remarks>
		public void trace(string message, Exception e)
		{
			// The text is formatted before the null-logger check, so this work happens even when
			// nothing is logged.
			trace(_formatExceptionMessage(message, e));
		}

		/// <summary>
		/// Debugs the specified message.
		/// </summary>
		/// <param name="message">The message.</param>
		/// <param name="e">Exception associated with the trace</param>
		/// <remarks>
		/// This function will write out the formatted string with the message, exception
		/// message, and stack trace <term>Use this to log exceptions</term>
		/// </remarks>
		public void debug(string message, Exception e)
		{
			debug(_formatExceptionMessage(message, e));
		}

		/// <summary>
		/// Infoes the specified message.
		/// </summary>
		/// <param name="message">The message.</param>
		/// <param name="e">Exception associated with the trace</param>
		/// <remarks>
		/// This function will write out the formatted string with the message, exception
		/// message, and stack trace <term>Use this to log exceptions</term>
		/// </remarks>
		public void info(string message, Exception e)
		{
			info(_formatExceptionMessage(message, e));
		}

		/// <summary>
		/// Warns the specified message.
		/// </summary>
		/// <param name="message">The message.</param>
		/// <param name="e">Exception associated with the trace</param>
		/// <remarks>
		/// This function will write out the formatted string with the message, exception
		/// message, and stack trace <term>Use this to log exceptions</term>
		/// </remarks>
		public void warn(string message, Exception e)
		{
			warn(_formatExceptionMessage(message, e));
		}

		/// <summary>
		/// Errors the specified message.
		/// </summary>
		/// <param name="message">The message.</param>
		/// <param name="e">Exception associated with the trace</param>
		/// <remarks>
		/// This function will write out the formatted string with the message, exception
		/// message, and stack trace <term>Use this to log exceptions</term>
		/// </remarks>
		public void error(string message, Exception e)
		{
			error(_formatExceptionMessage(message, e));
		}

		/// <summary>
		/// Traces the specified exception.
		/// </summary>
		/// <param name="e">The exception.</param>
        /// <remarks>
        /// This function will write out the formatted exception
        /// message, and stack trace <term>Use this to log exceptions</term>
        /// </remarks>
		public void trace(Exception e)
		{
			trace(StringFromException(e));
		}

		/// <summary>
		/// Debugs the specified exception.
		/// </summary>
		/// <param name="e">The exception.</param>
        /// <remarks>
        /// This function will write out the formatted exception
        /// message, and stack trace <term>Use this to log exceptions</term>
        /// </remarks>
		public void debug(Exception e)
		{
			debug(StringFromException(e));
		}

		/// <summary>
		/// Infoes the specified exception.
		/// </summary>
		/// <param name="e">The exception.</param>
        /// <remarks>
        /// This function will write out the formatted exception
        /// message, and stack trace <term>Use this to log exceptions</term>
        /// </remarks>
		public void info(Exception e)
		{
			info(StringFromException(e));
		}

		/// <summary>
		/// Warns the specified exception.
		/// </summary>
		/// <param name="e">The exception.</param>
        /// <remarks>
        /// This function will write out the formatted exception
        /// message, and stack trace <term>Use this to log exceptions</term>
        /// </remarks>
		public void warn(Exception e)
		{
			warn(StringFromException(e));
		}

		/// <summary>
		/// Errors the specified exception.
		/// </summary>
		/// <param name="e">The exception.</param>
        /// <remarks>
        /// This function will write out the formatted exception
        /// message, and stack trace <term>Use this to log exceptions</term>
        /// </remarks>
		public void error(Exception e)
		{
			error(StringFromException(e));
		}
		#region -- Dispose --

		/// <summary>
		/// Dispose our logger
		/// </summary>
		public void Dispose()
		{

			if (!disposed)
			{
				Dispose(true);
				// Once the logger has been released here, the finalizer has nothing left to do, so
				// it is suppressed.
				GC.SuppressFinalize(this);
				// The flag is set only after a full release, so Dispose is idempotent.
				disposed = true;
			}
		}

		/// <summary>
		/// Disposable finalizer.
		/// </summary>
		~LoggerWrapper() 
		{
			// Runs only when Dispose was never called.
			Dispose(false);
		}

		/// <summary>
		/// Releases unmanaged and - optionally - managed resources.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			// Exceptions are swallowed because this also runs from the finalizer, where an
			// escaping exception would end the process.
			try
			{
				ReleaseLogger();
			}
			catch (Exception)
			{
			}
		}

		private void ReleaseLogger()
		{
			// Only an ILogger obtained from the host is released. An IDisposable wrapper is
			// disposed; otherwise the COM reference is dropped with Marshal.ReleaseComObject, not
			// both.
			if (logger != null && logger is ModelCenter.ILogger)
			{
				if (logger is IDisposable)
				{
					((IDisposable)logger).Dispose();
				}
				else
				{
					Marshal.ReleaseComObject(logger);
				}
				// Clearing the field makes every later log call and level check a silent no-op,
				// and stops a second release if Dispose runs again.
				logger = null;
			}
		}

		#endregion
	}
}
