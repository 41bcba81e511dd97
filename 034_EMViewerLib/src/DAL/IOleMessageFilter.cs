using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace EMViewerLib.DAL
{
    /// <summary>
    /// The GUID is the standard COM IMessageFilter id, so the runtime treats implementers as the
    /// OLE message filter for busy-call handling.
    /// </summary>
    [ComImport]
    [Guid("00000016-0000-0000-C000-000000000046")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    interface IOleMessageFilter
    {
        /// <summary>
        /// PreserveSig keeps the raw HRESULT-style int as the return value instead of turning it
        /// into an exception.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo);

        /// <summary>
        /// Under the COM contract, returning -1 cancels the rejected call, while a value of zero or
        /// more is the delay in milliseconds before retrying.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        int MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType);
    }

    /// <summary>COM's answers to an incoming or rejected call (SERVERCALL in objidl.h).</summary>
    enum SERVERCALL { SERVERCALL_ISHANDLED = 0, SERVERCALL_REJECTED = 1, SERVERCALL_RETRYLATER = 2 }

    /// <summary>COM's answers to a message pending during a call (PENDINGMSG in objidl.h).</summary>
    enum PENDINGMSG { PENDINGMSG_CANCELCALL = 0, PENDINGMSG_WAITNOPROCESS = 1, PENDINGMSG_WAITDEFPROCESS = 2 }
}
