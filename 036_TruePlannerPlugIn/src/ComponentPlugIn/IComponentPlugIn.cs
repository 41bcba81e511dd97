/*
 * Declares the late-bound COM dispatch interface through which a host drives a component plug-in.
 * The host hands over its own objects in construct, asks for the setup UI with show, stores and
 * restores the setup as a string through toString and fromString, and triggers run and onEnd. Each
 * member's DispId is the number the host binds it by, so changing a DispId breaks calls from the
 * host.
 */
namespace ComponentPlugIn
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security;

    [ComImport]
    [Guid("BDE1B2FF-1745-438C-B7CE-F671BE78BE01")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IComponentPlugIn
    {

        /// <summary>
        /// dataCollector is marked Optional, so a caller may leave it out; all three arguments
        /// arrive as IDispatch pointers.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void construct([MarshalAs(UnmanagedType.IDispatch)] object modelCenter, [MarshalAs(UnmanagedType.IDispatch)] object addToModel, [Optional, MarshalAs(UnmanagedType.IDispatch)] object dataCollector);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        bool show();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toString();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void fromString([MarshalAs(UnmanagedType.BStr)] string setupString);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        void run();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        void onEnd();
    }
}
