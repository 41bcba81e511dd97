/*
 * Declares a late-bound COM dispatch interface through which managed code reads and writes a
 * variable's double value and string reference, walks its links to other variables and reads or
 * sets metadata and named properties on it. Each call is routed through IDispatch::Invoke using
 * the DispId on the member, so the DispIds, not the member names or their order, must match what
 * the server expects. The runtime supplies the proxy, so no member has a managed body. Strings
 * cross as BSTRs, loosely typed object values as VARIANTs, and objects as IDispatch pointers.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport with this Guid binds the type to an interface the COM server already defines; if
    /// the Guid changes, casting a server object to this interface fails with InvalidCastException
    /// because the server no longer reports the IID.
    /// </summary>
    [ComImport]
    [Guid("4864FF03-3DE9-11D3-A50E-00A024B5452E")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IReferenceVariable
    {
        /// <summary>
        /// The getter and setter share one DispId; Invoke tells them apart by the property-get or
        /// property-put flag, so both accessors must carry the same number as the property.
        /// </summary>
        [DispId(17)]
        bool hasChanged { [DispId(17), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(17), MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispId(18)]
        bool hide { [DispId(18), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(18), MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        /// <summary>
        /// Marshaled as a raw IDispatch pointer, so the getter yields a late-bound object and the
        /// setter needs an object the runtime can expose through IDispatch.
        /// </summary>
        [DispId(22)]
        object OwningComponent { [MethodImpl(MethodImplOptions.InternalCall), DispId(22)][return: MarshalAs(UnmanagedType.IDispatch)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(22)][param: MarshalAs(UnmanagedType.IDispatch)] set; }
        
        /// <summary>
        /// The double crosses as VT_R8, with no conversion on either side.
        /// </summary>
        [DispId(1001)]
        double value { [DispId(1001), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1001), MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispId(1002)]
        string reference { [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)][return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1002)][param: MarshalAs(UnmanagedType.BStr)] set; }
        
        /// <summary>
        /// Struct marshaling sends the value as a VARIANT, so the getter may return any
        /// VARIANT-compatible type, and a VT_EMPTY result arrives as null; callers must check the
        /// runtime type before casting.
        /// </summary>
        [DispId(1009)]
        object referencedVariables { [MethodImpl(MethodImplOptions.InternalCall), DispId(1009)][return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1009)][param: MarshalAs(UnmanagedType.Struct)] set; }
        
        [DispId(1010)]
        object referencedVariable { [MethodImpl(MethodImplOptions.InternalCall), DispId(1010)][return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1010)][param: MarshalAs(UnmanagedType.Struct)] set; }
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        bool isValid();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        void validate();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getName();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFullName();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getType();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        bool isInput();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(7)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toString();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(8)]
        void fromString([MarshalAs(UnmanagedType.BStr)] string value);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringAbsolute();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(10)]
        void invalidate();
        
        /// <summary>
        /// Both parameters are Optional: a C# caller may leave them out, and the runtime then
        /// passes a missing-argument VARIANT, leaving the server to apply its own default.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(11)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directPrecedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(12)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directDependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        
        /// <summary>
        /// Takes only the one optional argument, unlike directPrecedents and directDependents,
        /// which take two.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(13)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(14)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(15)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(16)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(19)]
        bool isInputToComponent();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(20)]
        bool isInputToModel();
        
        /// <summary>
        /// The two enum arguments travel as plain integers, so their numeric values must stay in
        /// step with what the server expects; value goes as a VARIANT, so any VARIANT-compatible
        /// type can be passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(21)]
        void setMetadata([MarshalAs(UnmanagedType.BStr)] string name, MetadataType type, [MarshalAs(UnmanagedType.Struct)] object value, MetadataAccess access, bool archive);
        
        /// <summary>
        /// Returns a VARIANT, so the result's type depends on what was stored under name and must
        /// be checked before use.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(23)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMetadata([MarshalAs(UnmanagedType.BStr)] string name);
        
        /// <summary>
        /// The new property comes back as a bare IDispatch; its members can only be reached
        /// late-bound or through a cast to an imported interface it supports.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1005)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createRefProp([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string type);
        
        /// <summary>
        /// The reader returns a VARIANT while setRefPropValue only accepts a string, so a value
        /// read back need not be a string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1006)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getRefPropValue([MarshalAs(UnmanagedType.BStr)] string name);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1007)]
        void setRefPropValue([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string value);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1008)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getRefPropValueAbsolute([MarshalAs(UnmanagedType.BStr)] string name);
    }
}
