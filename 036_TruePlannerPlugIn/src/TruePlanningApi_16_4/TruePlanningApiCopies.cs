// The plug-in's own copies of Connection and IApplication, left out of the build: the fuller ones in
// 034_EMViewerLib/src/TruePlanningApi_16_4/Structures.cs are built once, in stubs/TruePlanningApi_16_4.
namespace TruePlanningApi_16_4
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security;

    /// <summary>
    /// Only the members used here are declared; the DispIds tie each one to the COM type.
    /// </summary>
    [Guid("A5E8866A-12DE-4459-8D06-0726EA21B5F9"), TypeIdentifier]
    [ComImport]
    public interface Connection
    {

        [DispId(2)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
    }
    [Guid("3F5E72C6-12C2-47FE-ACD1-1C7179A3AB15"), TypeIdentifier]
    [ComImport]
    public interface IApplication
    {
        /// <summary>
        /// Returns a session whose project list stays readable until Logout.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Session Login([In, Optional, MarshalAs(UnmanagedType.Struct)] object ConnectionString);
        [DispId(2)]
        Connections Connections { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        /// <summary>
        /// Owner and connection are optional; passing null opens a local file project.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(21)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Project OpenProject([In, MarshalAs(UnmanagedType.BStr)] string filePath, [In, Optional, MarshalAs(UnmanagedType.Struct)] object OwnerName, [In, Optional, MarshalAs(UnmanagedType.Struct)] object connString);
        /// <summary>
        /// Creates grid options for a named grid type, such as the project element data item grid.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(25)]
        [return: MarshalAs(UnmanagedType.Interface)]
        GridOptions NewGridOptions([In, MarshalAs(UnmanagedType.BStr)] string GridType);
    }
}
