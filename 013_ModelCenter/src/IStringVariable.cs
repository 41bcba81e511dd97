/*
 * Declares the early-bound .NET view of a COM dispatch interface for a string-valued model
 * variable. Each call goes through the runtime's callable wrapper, which invokes the member
 * through IDispatch by its DispId, so the numeric IDs, not the C# names or declaration order, must
 * match the server's type library. It carries the same members and IDs as IVariable, plus
 * string-specific value, description and enumeration properties. Strings cross as BSTRs, loosely
 * typed arguments as VARIANTs, and graph queries come back as bare dispatch objects that the
 * caller must cast or bind late.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid identifies the interface to COM. With ComImport and no body, the runtime supplies
    /// the implementation through the wrapper, so no .NET class implements this type.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("985910E3-C34D-11D2-A4E8-00A024B5452E")]
    public interface IStringVariable
    {
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isValid();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        void validate();
        /// <summary>
        /// Both accessors reuse the property's DispId, so reading and writing reach the same
        /// dispatch member as a property get or put.
        /// </summary>
        [DispId(0x11)]
        bool hasChanged { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)] get; [DispId(0x11), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0x12)]
        bool hide { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)] get; [DispId(0x12), MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getName();
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFullName();
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getType();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        bool isInput();
        /// <summary>
        /// Lowercase toString is a separate member from object.ToString, so calling ToString on the
        /// wrapper does not reach this server method.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toString();
        /// <summary>
        /// Counterpart of toString: takes a .NET string and hands it to the server as a BSTR.
        /// </summary>
        [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void fromString([MarshalAs(UnmanagedType.BStr)] string value);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringAbsolute();
        /// <summary>
        /// The properties and setInitialValue at IDs 0x3e9 to 0x3ee exist only on this interface,
        /// not on IVariable. value is marshalled as a BSTR in both directions.
        /// </summary>
        [DispId(0x3e9)]
        string value { [DispId(0x3e9), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x3e9), MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x3ee)]
        string valueAbsolute { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ee)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x3ee), MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void invalidate();
        /// <summary>
        /// Both optional parameters are marshalled as VARIANTs, so C# callers may omit them or pass
        /// any boxed value. The result is an untyped dispatch object that the caller must cast or
        /// use late-bound.
        /// </summary>
        [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directPrecedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(12)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directDependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        /// <summary>
        /// Takes only the reserved VARIANT, unlike the node queries above, which also accept
        /// followSuspended.
        /// </summary>
        [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(14)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(0x13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isInputToComponent();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(20)]
        bool isInputToModel();
        /// <summary>
        /// name goes as a BSTR and value as a VARIANT, so any boxed type can be passed, while type
        /// and access travel as their MetadataType and MetadataAccess enum values.
        /// </summary>
        [DispId(0x15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setMetadata([MarshalAs(UnmanagedType.BStr)] string name, MetadataType type, [MarshalAs(UnmanagedType.Struct)] object value, MetadataAccess access, bool archive);
        /// <summary>
        /// Returns whatever VARIANT the server holds under name, unboxed to a .NET object, so
        /// callers must check its runtime type before using it.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x17)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMetadata([MarshalAs(UnmanagedType.BStr)] string name);
        [DispId(0x3ed), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setInitialValue([MarshalAs(UnmanagedType.BStr)] string value);
        [DispId(0x3ea)]
        string description { [DispId(0x3ea), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x3ea), MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// enumValues and enumAliases are each a single string in both directions, with no
        /// splitting or parsing on the .NET side.
        /// </summary>
        [DispId(0x3eb)]
        string enumValues { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3eb)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x3eb), MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x3ec)]
        string enumAliases { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ec)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x3ec), MethodImpl(MethodImplOptions.InternalCall)] [param: MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// The setter marshals its argument as an IDispatch pointer, so the value assigned must be
        /// a COM-visible object that supports IDispatch.
        /// </summary>
        [DispId(0x16)]
        object OwningComponent { [DispId(0x16), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)] [param: MarshalAs(UnmanagedType.IDispatch)] set; }
    }
}
