using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace EMViewerLib.DAL
{
    /// <summary>
    /// Source: http://msdn.microsoft.com/en-us/library/ms228772.aspx#default_processing_of_activexinterfaces
    /// </summary>
    public class MessageFilter: IOleMessageFilter
    {
        [DllImport("Ole32.dll")]
        private static extern int CoRegisterMessageFilter(IOleMessageFilter newFilter, out IOleMessageFilter oldFilter);

        /// <summary>
        /// Call to register the filter
        /// </summary>
        public static void Register()
        {
            IOleMessageFilter newFilter = new MessageFilter();
            IOleMessageFilter oldFilter = null;

            CoRegisterMessageFilter(newFilter, out oldFilter);
        }

        /// <summary>
        /// Call to revoke the filter
        /// </summary>
        public static void Revoke()
        {
            // Passing null restores default COM behaviour for this thread.
            IOleMessageFilter oldFilter = null;

            CoRegisterMessageFilter(null, out oldFilter);
        }

        #region IOleMessageFilter Members
        /// <summary>
        /// Accepts every incoming call.
        /// </summary>
        int IOleMessageFilter.HandleInComingCall(int dwCallType, nint hTaskCaller, int dwTickCount, nint lpInterfaceInfo)
        {
            return (int)SERVERCALL.SERVERCALL_ISHANDLED;
        }

        /// <summary>
        /// Only a retry-later rejection is retried; a value from 0 to 99 means retry immediately,
        /// and -1 cancels so the caller gets the failure.
        /// </summary>
        int IOleMessageFilter.RetryRejectedCall(nint hTaskCallee, int dwTickCount, int dwRejectType)
        {
            // Thread call was rejected, so try again.
            if (dwRejectType == (int)SERVERCALL.SERVERCALL_RETRYLATER)
            {
                // retry thread call at once, if return value >= 0 & <100
                return 99;
            }
            return -1; // too busy; cancel call
        }

        /// <summary>
        /// Lets COM do its default processing of messages that arrive while waiting for a reply.
        /// </summary>
        int IOleMessageFilter.MessagePending(nint hTaskCallee, int dwTickCount, int dwPendingType)
        {
            return (int)PENDINGMSG.PENDINGMSG_WAITDEFPROCESS;
        }
        #endregion
    }
}
