using System;
using System.Threading;

namespace EMViewerLib.Domain
{
    /// <summary>
    /// Holds the machine-wide log mutex for one write; throws when it is not had within the timeout.
    /// </summary>
    public sealed class LogMsgMutex : IDisposable
    {
        private readonly Mutex mutex = new Mutex(false, "TrueMapperLogMsgMutex");

        public LogMsgMutex(int timeoutMs)
        {
            try
            {
                if (!mutex.WaitOne(timeoutMs)) throw new TimeoutException("Log file is busy.");
            }
            catch (AbandonedMutexException) { }
        }

        public void Dispose()
        {
            mutex.ReleaseMutex();
            mutex.Dispose();
        }
    }
}
