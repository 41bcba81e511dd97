/*
 * Declares a managed binding to a COM dispatch interface whose implementation lives in an external
 * COM server. Apart from the runtime's marshalling, no code here runs in .NET. Each member is
 * reached late-bound through IDispatch::Invoke using the DISPID on its attribute, so member order
 * here does not affect calls, but every DISPID must match the server's. Strings cross as BSTRs,
 * doubles as 8-byte reals, object references as IDispatch pointers and loose values as VARIANTs.
 * Element access takes up to ten VARIANT indices through the value indexer or the getValue,
 * setValue and getValueAbsolute methods.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.Expando;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// The GUID is the interface identifier the runtime queries for when a server object is cast to
    /// this type, so changing it makes such casts fail. ComImport means no managed class implements
    /// these members; the runtime builds each dispatch call from the attributes.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("514D1080-6A11-11D3-A518-00A024B5452E")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComImport]
    public interface IDoubleArray
    {
        /// <summary>
        /// The property-level DispId(17) and the accessor-level DispId(0x11) are the same number in
        /// decimal and hex, and get and set go to that one DISPID as property-get and property-put.
        /// Unlike the methods below, this bool has no VariantBool attribute, so the runtime's
        /// default bool marshalling applies.
        /// </summary>
        [DispId(17)]
        bool hasChanged { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x11)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x11)] set; }
        /// <summary>
        /// Same pairing as hasChanged: 18 and 0x12 name one DISPID shared by get and set.
        /// </summary>
        [DispId(18)]
        bool hide { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x12)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x12)] set; }
        /// <summary>
        /// Values cross as IDispatch pointers in both directions. A value passed to set is
        /// marshalled to an IDispatch pointer, and get returns a runtime wrapper around the pointer
        /// the server hands back. DISPID 0x16 is 22.
        /// </summary>
        [DispId(0x16)]
        object OwningComponent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x16)] [return: MarshalAs(UnmanagedType.IDispatch)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x16)] [param: In, MarshalAs(UnmanagedType.IDispatch)] set; }
        /// <summary>
        /// DISPID 0x3e9 is 1001; the int crosses as a plain 32-bit integer with no conversion.
        /// </summary>
        [DispId(0x3e9)]
        int size { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x3e9)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x3e9)] set; }
        [DispId(0x3ee)]
        int numDimensions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x3ee)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x3ee)] set; }
        /// <summary>
        /// lowerBound and upperBound are marshalled as R8, an 8-byte IEEE double. Testing and
        /// clearing a bound use separate DISPIDs: hasLowerBound, hasUpperBound, clearLowerBound and
        /// clearUpperBound.
        /// </summary>
        [DispId(0x7d2)]
        double lowerBound { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d2)] [return: MarshalAs(UnmanagedType.R8)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d2)] [param: In, MarshalAs(UnmanagedType.R8)] set; }
        [DispId(0x7d3)]
        double upperBound { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d3)] [return: MarshalAs(UnmanagedType.R8)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d3)] [param: In, MarshalAs(UnmanagedType.R8)] set; }
        /// <summary>
        /// Each string property crosses as a BSTR: set sends a BSTR built from the .NET string, and
        /// get copies the returned BSTR into a new .NET string.
        /// </summary>
        [DispId(0x7d4)]
        string description { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d4)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d4)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x7d5)]
        string units { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d5)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d5)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// enumAliases and enumValues are plain BSTR properties; nothing on this side parses their
        /// contents.
        /// </summary>
        [DispId(0x7d6)]
        string enumAliases { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d6)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d6)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x7d7)]
        string enumValues { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d7)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d7)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x7de)]
        string format { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7de)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7de)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// VariantBool maps the result from a COM VARIANT_BOOL, where VARIANT_FALSE (0) becomes
        /// false and VARIANT_TRUE (-1) becomes true.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool isValid();
        /// <summary>
        /// validate and invalidate take no arguments and return nothing. Their effect can only be
        /// observed through other members such as isValid, or through an exception if the server
        /// reports an error.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void validate();
        /// <summary>
        /// getName, getFullName and getType sit at consecutive DISPIDs 3, 4 and 5. Each one returns
        /// a BSTR converted into a .NET string.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getName();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFullName();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getType();
        /// <summary>
        /// isInput, isInputToComponent and isInputToModel are three distinct dispatch calls, at
        /// DISPIDs 6, 19 and 20, and each returns a VARIANT_BOOL mapped to bool.
        /// </summary>
        [return: MarshalAs(UnmanagedType.VariantBool)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        bool isInput();
        /// <summary>
        /// This lowercase toString is a COM method at DISPID 7 and is separate from
        /// Object.ToString, so only calls spelled this way reach the server.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toString();
        /// <summary>
        /// The string is marshalled In only, as a BSTR; nothing is written back into the caller's
        /// variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)]
        void fromString([MarshalAs(UnmanagedType.BStr), In] string value);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string toStringAbsolute();
        [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void invalidate();
        /// <summary>
        /// Optional object parameters are sent as VARIANTs. When a C# caller omits one,
        /// Type.Missing is passed, which interop sends as a VARIANT marking the argument as not
        /// supplied. The result is an IDispatch wrapper whose members are not declared here and can
        /// only be reached late-bound, for example through dynamic.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directPrecedents([MarshalAs(UnmanagedType.Struct), In, Optional] object followSuspended, [In, Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        /// <summary>
        /// Same shape as directPrecedents, under DISPID 12: two optional VARIANTs in and an
        /// IDispatch out.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(12)]
        object directDependents([MarshalAs(UnmanagedType.Struct), Optional, In] object followSuspended, [In, MarshalAs(UnmanagedType.Struct), Optional] object reserved);
        /// <summary>
        /// precedentLinks and dependentLinks, at DISPIDs 13 and 14, take only the optional reserved
        /// VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedentLinks([In, Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(14)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependentLinks([Optional, MarshalAs(UnmanagedType.Struct), In] object reserved);
        /// <summary>
        /// precedents and dependents repeat the argument shape of directPrecedents and
        /// directDependents under their own DISPIDs, 15 and 16.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(15)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedents([In, Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [In, MarshalAs(UnmanagedType.Struct), Optional] object reserved);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(16), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        object dependents([In, Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct), In] object reserved);
        [return: MarshalAs(UnmanagedType.VariantBool)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(19)]
        bool isInputToComponent();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(20)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool isInputToModel();
        /// <summary>
        /// Dispatch arguments are positional, so the order matters: name as a BSTR, type, value as
        /// a VARIANT, access, and archive as a VARIANT_BOOL. MetadataType and MetadataAccess carry
        /// no MarshalAs, so their type's default marshalling applies.
        /// </summary>
        [DispId(0x15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setMetadata([In, MarshalAs(UnmanagedType.BStr)] string name, MetadataType type, [In, MarshalAs(UnmanagedType.Struct)] object value, MetadataAccess access, [MarshalAs(UnmanagedType.VariantBool)] bool archive);
        /// <summary>
        /// Returns whatever VARIANT the server yields for the name, unwrapped into a matching .NET
        /// type, so callers must test or cast the result.
        /// </summary>
        [DispId(0x17), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMetadata([In, MarshalAs(UnmanagedType.BStr)] string name);
        /// <summary>
        /// The Ex string methods take a single int index, whereas the value accessors below take up
        /// to ten VARIANT indices.
        /// </summary>
        [DispId(0x3ea), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringEx(int index);
        /// <summary>
        /// The string comes first and the index second, the same value-first order setValue uses.
        /// </summary>
        [DispId(0x3eb), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void fromStringEx([MarshalAs(UnmanagedType.BStr), In] string value, int index);
        [DispId(0x3ec), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringAbsoluteEx(int index);
        /// <summary>
        /// dim is an optional VARIANT; if it is omitted, it is sent as not supplied and the server
        /// chooses how to treat the call.
        /// </summary>
        [DispId(0x3ef), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int getLength([MarshalAs(UnmanagedType.Struct), In, Optional] object dim);
        /// <summary>
        /// length is first and the optional dim last, so a one-argument call sends only the length.
        /// </summary>
        [DispId(0x3f0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setLength(int length, [In, Optional, MarshalAs(UnmanagedType.Struct)] object dim);
        /// <summary>
        /// d1 is a required int, while d2 to d10 are optional VARIANTs, so one call can give from
        /// one to ten dimensions. For example, setDimensions(3, 4) sends 3 and 4 and marks d3
        /// through d10 as not supplied.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x3f1)]
        void setDimensions(int d1, [In, MarshalAs(UnmanagedType.Struct), Optional] object d2, [In, MarshalAs(UnmanagedType.Struct), Optional] object d3, [MarshalAs(UnmanagedType.Struct), Optional, In] object d4, [MarshalAs(UnmanagedType.Struct), Optional, In] object d5, [MarshalAs(UnmanagedType.Struct), Optional, In] object d6, [MarshalAs(UnmanagedType.Struct), In, Optional] object d7, [MarshalAs(UnmanagedType.Struct), In, Optional] object d8, [MarshalAs(UnmanagedType.Struct), Optional, In] object d9, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d10);
        /// <summary>
        /// IndexerName("value") gives the C# indexer the metadata name value. DISPID 0x7d1 (2001)
        /// sends reads as property-get and writes as property-put, with the indices as arguments.
        /// Indices are VARIANTs, so their type is not restricted here; the server decides what it
        /// accepts.
        /// </summary>
        [DispId(0x7d1), IndexerName("value")]
        double this[[MarshalAs(UnmanagedType.Struct), In] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [MarshalAs(UnmanagedType.Struct), In, Optional] object d3, [MarshalAs(UnmanagedType.Struct), In, Optional] object d4, [MarshalAs(UnmanagedType.Struct), In, Optional] object d5, [MarshalAs(UnmanagedType.Struct), In, Optional] object d6, [In, MarshalAs(UnmanagedType.Struct), Optional] object d7, [In, MarshalAs(UnmanagedType.Struct), Optional] object d8, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d9, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d10] { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d1)] [return: MarshalAs(UnmanagedType.R8)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d1)] [param: In, MarshalAs(UnmanagedType.R8)] set; }
        /// <summary>
        /// hasLowerBound and hasUpperBound return VARIANT_BOOL. The matching clear calls take no
        /// arguments and sit at 0x7e3 and 0x7e2 respectively.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7d8)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool hasLowerBound();
        [DispId(0x7d9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.VariantBool)]
        bool hasUpperBound();
        /// <summary>
        /// getValue takes the same ten index slots as the indexer's get, but it is sent as a method
        /// call under its own DISPID, 0x7da.
        /// </summary>
        [DispId(0x7da), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.R8)]
        double getValue([In, MarshalAs(UnmanagedType.Struct)] object d1, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d2, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d3, [Optional, MarshalAs(UnmanagedType.Struct), In] object d4, [Optional, MarshalAs(UnmanagedType.Struct), In] object d5, [MarshalAs(UnmanagedType.Struct), Optional, In] object d6, [MarshalAs(UnmanagedType.Struct), Optional, In] object d7, [MarshalAs(UnmanagedType.Struct), In, Optional] object d8, [Optional, MarshalAs(UnmanagedType.Struct), In] object d9, [MarshalAs(UnmanagedType.Struct), In, Optional] object d10);
        /// <summary>
        /// The double comes first, then the required d1 and the optional d2 to d10. For example,
        /// setValue(2.5, 1, 0) sends 2.5 with indices 1 and 0 and leaves d3 onward marked as not
        /// supplied.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7db)]
        void setValue([MarshalAs(UnmanagedType.R8)] double value, [In, MarshalAs(UnmanagedType.Struct)] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [MarshalAs(UnmanagedType.Struct), Optional, In] object d3, [MarshalAs(UnmanagedType.Struct), Optional, In] object d4, [Optional, In, MarshalAs(UnmanagedType.Struct)] object d5, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d6, [Optional, In, MarshalAs(UnmanagedType.Struct)] object d7, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d8, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d9, [Optional, In, MarshalAs(UnmanagedType.Struct)] object d10);
        /// <summary>
        /// Returns a single VARIANT converted to a .NET object; its runtime type comes from the
        /// server, so check it before casting.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x7dc), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        object getArray();
        /// <summary>
        /// The argument is one In-only VARIANT, so any value the runtime can convert to a VARIANT
        /// passes the marshaller, and the server decides whether to accept it.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7dd)]
        void setArray([MarshalAs(UnmanagedType.Struct), In] object array);
        /// <summary>
        /// The formatted trio at 0x7df to 0x7e1 mirrors the Ex string methods at 0x3ea to 0x3ec,
        /// each taking one int index.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7df)]
        string toFormattedStringEx(int index);
        /// <summary>
        /// Like fromStringEx, the string comes first and the index second.
        /// </summary>
        [DispId(0x7e0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void fromFormattedStringEx([In, MarshalAs(UnmanagedType.BStr)] string value, int index);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7e1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toFormattedStringAbsoluteEx(int index);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7e2)]
        void clearUpperBound();
        [DispId(0x7e3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void clearLowerBound();
        /// <summary>
        /// getValueAbsolute takes the same index shape as getValue under DISPID 0x7e4, and both
        /// return an R8 double.
        /// </summary>
        [return: MarshalAs(UnmanagedType.R8)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x7e4)]
        double getValueAbsolute([MarshalAs(UnmanagedType.Struct), In] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [MarshalAs(UnmanagedType.Struct), In, Optional] object d3, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d4, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d5, [MarshalAs(UnmanagedType.Struct), Optional, In] object d6, [MarshalAs(UnmanagedType.Struct), In, Optional] object d7, [Optional, MarshalAs(UnmanagedType.Struct), In] object d8, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d9, [In, Optional, MarshalAs(UnmanagedType.Struct)] object d10);
    }
}
