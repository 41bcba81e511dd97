using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

#pragma warning disable

namespace ModelCenter
{
    /// <summary>
    /// Interface ILogger
    /// </summary>
    [ComImport]
    [Guid("b478a93f-8bac-43c5-9c4c-bd4af8c9bac1")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface ILogger
    {
        /// <summary>
        /// Interface ILogger Method isTraceEnabled
        ///
        /// </summary>
        [DispId(9)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isTraceEnabled();

        /// <summary>
        /// Interface ILogger Method isDebugEnabled
        ///
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isDebugEnabled();

        /// <summary>
        /// Interface ILogger Method isInfoEnabled
        ///
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isInfoEnabled();

        /// <summary>
        /// Interface ILogger Method isWarnEnabled
        ///
        /// </summary>
        [DispId(3)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isWarnEnabled();

        /// <summary>
        /// Interface ILogger Method isErrorEnabled
        ///
        /// </summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isErrorEnabled();

        /// <summary>
        /// Interface ILogger Method trace
        ///
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void trace([MarshalAs(UnmanagedType.BStr)] [In] string message);

        /// <summary>
        /// Interface ILogger Method debug
        ///
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void debug([MarshalAs(UnmanagedType.BStr)] [In] string message);

        /// <summary>
        /// Interface ILogger Method info
        ///
        /// </summary>
        [DispId(6)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void info([MarshalAs(UnmanagedType.BStr)] [In] string message);

        /// <summary>
        /// Interface ILogger Method warn
        ///
        /// </summary>
        [DispId(7)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void warn([MarshalAs(UnmanagedType.BStr)] [In] string message);

        /// <summary>
        /// Interface ILogger Method error
        ///
        /// </summary>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void error([MarshalAs(UnmanagedType.BStr)] [In] string message);
    }

    /// <summary>
    /// Interface ILoginCallback
    /// </summary>
    [ComImport]
    [Guid("3c596b3e-0b8a-4b07-87d5-e9c165f858fb")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface ILoginCallback
    {
        /// <summary>
        /// Interface ILoginCallback Method requestAuthCredentials
        ///
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool requestAuthCredentials([MarshalAs(UnmanagedType.BStr)] [In] string uri, bool isFailedAttempt, [MarshalAs(UnmanagedType.Struct)] ref object userName, [MarshalAs(UnmanagedType.Struct)] ref object password, [MarshalAs(UnmanagedType.Struct)] ref object savePassword);

        /// <summary>
        /// Interface ILoginCallback Method loginSucceeded
        ///
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void loginSucceeded([MarshalAs(UnmanagedType.BStr)] [In] string uri, [MarshalAs(UnmanagedType.BStr)] [In] string userName, [MarshalAs(UnmanagedType.BStr)] [In] string password, bool savePassword);

        /// <summary>
        /// Interface ILoginCallback Method verifySslWarning
        ///
        /// </summary>
        [DispId(3)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool verifySslWarning([MarshalAs(UnmanagedType.BStr)] [In] string msg);
    }
}
