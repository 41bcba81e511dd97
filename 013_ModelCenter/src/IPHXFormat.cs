/*
 * Declares three IDispatch-based COM interfaces through which managed code calls objects supplied
 * by an external COM component. No implementation lives here, because ComImport makes the runtime
 * forward each call to the underlying COM object. IPHXFormat converts between strings and 32-bit
 * integers or doubles. IRefArrayProp and IRefProp expose the same descriptive properties plus name
 * and type getters under separate interface IDs. Every call is dispatched by DispId, so the
 * numbers and GUIDs must stay matched to the COM server's registration.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID is the interface ID checked when a COM object is cast to this type, and a mismatch
    /// with the server makes the cast fail. InterfaceIsIDispatch routes every member through
    /// IDispatch::Invoke by its DispId rather than by a vtable slot. So the order of members in
    /// this declaration does not matter, but their DispIds do.
    /// </summary>
    [ComImport, Guid("F7E774F5-A4CA-41D0-8F48-CC6B45043FB4"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IPHXFormat
    {
        /// <summary>
        /// Strings cross the boundary as BSTRs in both directions, as the MarshalAs attributes on
        /// this and the following members require.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall), PreserveSig]
        void setFormat([MarshalAs(UnmanagedType.BStr)] string format);
        /// <summary>
        /// The int here maps to a 32-bit COM long, so values outside the Int32 range cannot pass
        /// through this member or the other long conversions.
        /// </summary>
        [DispId(2), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)]
        int stringToLong([MarshalAs(UnmanagedType.BStr)] string str);
        [PreserveSig, DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        double stringToDouble([MarshalAs(UnmanagedType.BStr)] string str);
        [DispId(4), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string longToString(int val);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(5), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)]
        string doubleToString(double val);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(6)]
        string getFormat();
        [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(7)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string stringToString([MarshalAs(UnmanagedType.BStr)] string str);
        [DispId(8), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string longToEditableString(int val);
        [PreserveSig, DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string doubleToEditableString(double val);
    }

    [ComImport, Guid("5BFF8381-7802-11D3-A524-00A024B5452E"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IRefArrayProp
    {
        /// <summary>
        /// Getter and setter share one DispId, and Invoke tells them apart by the property-get or
        /// property-put flag of the call.
        /// </summary>
        [DispId(1)]
        string enumValues { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(2)]
        bool isInput { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(3)]
        string title { [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(4)]
        string description { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] [DispId(4)] get; [param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall), DispId(4)] set; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [PreserveSig]
        string getName();
        [PreserveSig, DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getType();
    }

    /// <summary>
    /// Same members and DispIds as IRefArrayProp but a different GUID, so casting succeeds only for
    /// objects that implement this particular interface ID.
    /// </summary>
    [ComImport, Guid("D3F8D5D4-7769-11D3-A522-00A024B5452E"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IRefProp
    {
        [DispId(1)]
        string enumValues { [DispId(1)] [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(2)]
        bool isInput { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] set; }
        [DispId(3)]
        string title { [DispId(3)] [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall)] get; [param: MarshalAs(UnmanagedType.BStr)] [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(4)]
        string description { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall), DispId(4)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(4)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [return: MarshalAs(UnmanagedType.BStr)]
        [PreserveSig, DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        string getName();
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6), PreserveSig]
        string getType();
    }
}
