using System;
using System.Threading;

namespace TPMidApp
{
    /// <summary>
    /// Holds the mutex that every TPMidApp shares for its log file while the object lives; it
    /// throws a TimeoutException when the mutex isn't obtained in time.
    /// </summary>
    public class TPMidAppMutex : IDisposable
    {
        private Mutex mutex = new Mutex(false, "TPMidAppLogMutex");
        private bool owned;

        public TPMidAppMutex(int timeoutMs)
        {
            try
            {
                owned = mutex.WaitOne(timeoutMs);
            }
            catch (AbandonedMutexException)
            {
                owned = true;
            }
            if (!owned)
            {
                mutex.Dispose();
                throw new TimeoutException("TPMidAppMutex - log file mutex not obtained within " + timeoutMs + " ms");
            }
        }

        public void Dispose()
        {
            if (owned)
            {
                mutex.ReleaseMutex();
                owned = false;
            }
            mutex.Dispose();
        }
    }
}
