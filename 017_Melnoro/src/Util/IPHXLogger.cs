using System;

namespace Melnoro.Util {
	/// <summary>
	/// Summary description for LANVEMEXLogger interface. This is a generic interface for adding custom logging
	/// to the LANVEMEX framework. 
	/// </summary>
	public interface IPHXLogger {
		/*
		 * Basic logging methods
		 */
		//log trace message
		void trace(string message);
  
		//log debug message
		void debug(string message);
  
		//log info message
		void info(string message);
  
		//log warn message
		void warn(string message);
  
		//log error message
		void error(string message);
  
		bool isTraceEnabled();
  
		bool isDebugEnabled();
  
		bool isInfoEnabled();
  
		bool isWarnEnabled();
  
		bool isErrorEnabled();
  
		/*
		 * Enhanced logging -> additional message recording
		 */
  
		//log trace message with exception
		void trace(string message, Exception e);
  
		//log debug message with exception
		void debug(string message, Exception e);
  
		//log info message with exception
		void info(string message, Exception e);
  
		//log warn message with exception
		void warn(string message, Exception e);
  
		//log error message with exception
		void error(string message, Exception e);
  
		/*
		 * Problem a d-uh if there are any issues with general
		 * calls to just trace, debug or info ... make sure that 
		 * all logger hunderstand the proper usage is to pass
		 * an exception
		 */
  
		//all logging implementations need a means of recording exception data...even if just msg
		void trace(Exception e);
  
		//all logging implementations need a means of recording exception data...even if just msg
		void debug(Exception e);
  
		//log info message with exception
		void info(Exception e);
  
		//log warn message with exception
		void warn(Exception e);
  
		//log error message with exception
		void error(Exception e);
	}
}
