/*
 * Declares the TruePlanning COM interfaces the plug-in calls: grid options set by feature name; a
 * project with its name, owner, Id, open and close calls and XML iteration runs; an enumerable
 * project collection; and a session that lists projects and logs out. Each member binds to the COM
 * server by its DispId, and strings cross as BSTRs.
 */
namespace TruePlanningApi_16_4
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security;

    [Guid("4CE28B25-95B4-4A9F-AA92-37E321AFFD25")]
    [ComImport]
    public partial interface GridOptions
    {
        /// <summary>
        /// Sets one named feature to a string; the plug-in sets ProjectToken to a project's Id to
        /// aim a grid request at that project.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void SetFeatureValue([In, MarshalAs(UnmanagedType.BStr)] string featureName, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetFeatureList([In, MarshalAs(UnmanagedType.BStr)] string featureListName);
    }
    [Guid("2BBC974E-16FD-47D7-9675-AC075A6A810F")]
    [ComImport]
    public partial interface Project
    {
        [DispId(2)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [param: In, MarshalAs(UnmanagedType.BStr)]
        set; }
        [DispId(11)]
        string OwnerName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        [DispId(0x10)]
        string Id { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x10)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x13)]
        void Open();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(20)]
        void Close();
        /// <summary>
        /// Takes a run-sequence XML string and returns the result XML as a string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x16)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string RunIteration([In, MarshalAs(UnmanagedType.BStr)] string inputXml);
    }
    [Guid("5AB726F4-C949-4395-BF9C-2BC40282FC4F")]
    [DefaultMember("Item")]
    [ComImport]
    public partial interface Projects : IEnumerable
    {
        /// <summary>
        /// DispId -4 is the standard COM enumerator member, and the custom marshaler wraps the
        /// returned IEnumVARIANT as an IEnumerator so foreach over Projects works.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
    }
    [Guid("E14A697B-5CF6-4BD4-AA55-E48FBFD44E61")]
    [ComImport]
    public interface Session
    {
        /// <summary>
        /// Both getProjectList and OpenProject walk this collection; only getProjectList calls
        /// Logout afterwards.
        /// </summary>
        [DispId(2)]
        Projects Projects { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)]
        void Logout();
    }
}
