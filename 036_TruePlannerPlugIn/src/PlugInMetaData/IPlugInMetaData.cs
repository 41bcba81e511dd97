/*
 * Declares a COM dispatch interface, identified by its GUID, through which a plug-in reports
 * metadata about itself: a description, author, version, help address, keywords and an icon
 * location. None of the members takes an argument, and each returns a single string marshaled as a
 * BSTR.
 */
namespace PlugInMetaData
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security;

    [ComImport]
    [Guid("BDE7EDB6-6FBD-4B71-8374-4CD42914F312")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IPlugInMetaData
    {
        /// <summary>
        /// DispIds 1 to 6 follow the member order; late-bound callers reach each getter by this
        /// number, not by its position or name.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getDescription();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getAuthor();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getVersion();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getHelpURL();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getKeywords();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getIconLocation();
    }
}
