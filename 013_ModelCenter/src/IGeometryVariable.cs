/*
 * Declares managed views of four COM automation interfaces so .NET code can drive objects from an
 * external host through late-bound IDispatch calls. Each member is bound by its DispId rather than
 * by its name or position. Strings cross as BSTRs, object-typed arguments cross as VARIANTs, and
 * results marked IDispatch come back as untyped runtime-callable wrappers that callers cast to a
 * further interface. No state is kept here; every call goes straight to the COM object behind the
 * wrapper. IGroups and IGlobalParameters act as indexed collections, and a group hands out its
 * Variables and Groups as VARIANTs.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid is the interface ID the runtime requests when a COM object is cast to
    /// IGeometryVariable, so changing it makes that cast fail. Because the interface is
    /// dispatch-only, the DispIds below decide which host member runs, and declaration order does
    /// not matter.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("E45A67F4-C367-11D2-A4E8-00A024B5452E"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IGeometryVariable
    {
        /// <summary>
        /// Getter and setter share DispId 0x11, and IDispatch tells them apart by the property-get
        /// or property-put invoke flag, so both accessors must keep the same id.
        /// </summary>
        [DispId(0x11)]
        bool hasChanged { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)] set; }
        [DispId(0x12)]
        bool hide { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)] set; }
        /// <summary>
        /// OwningComponent crosses as a raw IDispatch pointer, so the caller gets an untyped
        /// wrapper object and must cast it to whatever interface it expects.
        /// </summary>
        [DispId(0x16)]
        object OwningComponent { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)] [return: MarshalAs(UnmanagedType.IDispatch)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)] [param: MarshalAs(UnmanagedType.IDispatch)]
        set; }
        /// <summary>
        /// value is marshalled as a BSTR in both directions; a managed null string is sent as a
        /// null BSTR.
        /// </summary>
        [DispId(0x3e9)]
        string value { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3e9)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3e9)] [param: MarshalAs(UnmanagedType.BStr)]
        set; }
        [DispId(0x3ea)]
        string description { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ea)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ea)] [param: MarshalAs(UnmanagedType.BStr)]
        set; }
        /// <summary>
        /// The result crosses IDispatch as a VARIANT_BOOL and is converted to a managed bool by the
        /// interop layer.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        bool isValid();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        void validate();
        [return: MarshalAs(UnmanagedType.BStr)] [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string getName();
        [return: MarshalAs(UnmanagedType.BStr)] [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string getFullName();
        [return: MarshalAs(UnmanagedType.BStr)] [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string getType();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        bool isInput();
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
        string toString();
        /// <summary>
        /// fromString sends its text as a BSTR; how the host parses it is not fixed by this
        /// declaration.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(8)]
        void fromString([MarshalAs(UnmanagedType.BStr)] string value);
        [return: MarshalAs(UnmanagedType.BStr)] [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string toStringAbsolute();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(10)]
        void invalidate();
        /// <summary>
        /// followSuspended and reserved are Optional VARIANTs; when a caller leaves them out,
        /// interop passes Type.Missing as a not-found argument rather than null, so the host
        /// applies its own default.
        /// </summary>
        [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)]
        object directPrecedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [return: MarshalAs(UnmanagedType.IDispatch)] [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object directDependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(13)] [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [return: MarshalAs(UnmanagedType.IDispatch)] [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(14)]
        object dependentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(15)] [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [return: MarshalAs(UnmanagedType.IDispatch)] [DispId(0x10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object dependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x13)]
        bool isInputToComponent();
        [DispId(20), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isInputToModel();
        /// <summary>
        /// value is sent as a VARIANT so any automation type can be stored. The type and access
        /// enums cross as their integer values, so their numbering must match the host's.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x15)]
        void setMetadata([MarshalAs(UnmanagedType.BStr)] string name, MetadataType type, [MarshalAs(UnmanagedType.Struct)] object value, MetadataAccess access, bool archive);
        /// <summary>
        /// The metadata value returns as a VARIANT and arrives as a boxed managed object that the
        /// caller must convert.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x17)] [return: MarshalAs(UnmanagedType.Struct)]
        object getMetadata([MarshalAs(UnmanagedType.BStr)] string name);
        [DispId(0x3eb), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setInitialValue([MarshalAs(UnmanagedType.BStr)] string value);
    }

    /// <summary>
    /// A separate dispatch interface with its own IID; a wrapper obtained for IGeometryVariable
    /// cannot be used here without casting, which triggers a new interface query.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("CBBF5B6F-ED70-463D-B1E6-6DAE10500A4E"), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IGlobalParameters
    {
        /// <summary>
        /// Count is a plain int here, unlike IGroups.Count, which returns a VARIANT.
        /// </summary>
        [DispId(1)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] set; }
        /// <summary>
        /// The indexer binds to DispId 4. Its index is a VARIANT, so any automation value can be
        /// passed, and the host decides how to resolve it.
        /// </summary>
        [DispId(4)]
        object this[[MarshalAs(UnmanagedType.Struct)] object index] { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)] [return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)] [param: MarshalAs(UnmanagedType.Struct)] set; }
        /// <summary>
        /// DispId 0 is DISPID_VALUE, the host's default member. SpecialName marks get__item and
        /// set__item as the accessor pair for that default member, which is a different member from
        /// the DispId 4 indexer above.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName, DispId(0)] [return: MarshalAs(UnmanagedType.Struct)]
        object get__item([MarshalAs(UnmanagedType.Struct)] object index);
        [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), SpecialName]
        void set__item([MarshalAs(UnmanagedType.Struct)] object index, [MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Takes the same VARIANT index form as the accessors above; bexport crosses as a
        /// VARIANT_BOOL.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setExportToRemoteComponents([MarshalAs(UnmanagedType.Struct)] object index, bool bexport);
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Remove([MarshalAs(UnmanagedType.Struct)] object index);
    }

    /// <summary>
    /// Another dispatch-only interface; its IID shares a suffix with IGroups but differs in the
    /// leading digits, so each cast queries a distinct interface.
    /// </summary>
    [ComImport, Guid("0D132C39-CA70-11D5-A008-0010A4C22C0F"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IGroup
    {
        /// <summary>
        /// Variables and Groups are typed only as VARIANTs, so callers must check or cast what
        /// comes back before using it as a collection.
        /// </summary>
        [DispId(1)]
        object Variables { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [param: MarshalAs(UnmanagedType.Struct)]
        set; }
        [DispId(2)]
        object Groups { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] [return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] [param: MarshalAs(UnmanagedType.Struct)] set; }
        /// <summary>
        /// iconID is a plain int passed unchanged in both directions.
        /// </summary>
        [DispId(5)]
        int iconID { [MethodImpl(MethodImplOptions.InternalCall), DispId(5)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(5)] set; }
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)] [return: MarshalAs(UnmanagedType.BStr)]
        string getName();
        [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        string getFullName();
    }

    /// <summary>
    /// Collection of groups reached by late binding; there is no enumerator, so walking it means
    /// reading Count and then calling Item.
    /// </summary>
    [ComImport, Guid("0D132C3F-CA70-11D5-A008-0010A4C22C0F"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IGroups
    {
        /// <summary>
        /// Count comes back as a boxed VARIANT, not an int, so it must be converted, for example
        /// with Convert.ToInt32, before it can serve as a loop bound.
        /// </summary>
        [DispId(1)]
        object Count { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [param: MarshalAs(UnmanagedType.Struct)] set; }
        /// <summary>
        /// Item takes a VARIANT id, and its result is also a VARIANT that callers must cast, for
        /// example to IGroup.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)] [return: MarshalAs(UnmanagedType.Struct)]
        object Item([MarshalAs(UnmanagedType.Struct)] object id);
    }
}
