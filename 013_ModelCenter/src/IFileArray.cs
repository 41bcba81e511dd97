/*
 * Declares a late-bound COM dispatch interface to an external object that holds strings addressed
 * by up to ten index arguments, with file read and write, string conversion, metadata and link
 * queries. No member has a managed body: each call is routed through IDispatch::Invoke using its
 * DispId, and any state lives in the COM object. Most indexed members take ten VARIANT arguments,
 * where the first is required and the other nine may be omitted. Several members appear twice
 * under different DispIds, and each one reaches a separate dispatch member.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ModelCenter
{
    /// <summary>
    /// ComImport with this Guid makes the runtime QueryInterface the COM object for that exact IID
    /// when a reference is cast to IFileArray, so the Guid must match the server's interface.
    /// InterfaceIsIDispatch means calls go through Invoke by DispId rather than by vtable slot, so
    /// the order of members here has no effect, but each DispId must match the server's.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("14F18BD0-5BD9-4FCC-B084-7D95360631BE"), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IFileArray
    {
        /// <summary>
        /// InternalCall tells the runtime to supply the call itself; the managed interface holds no
        /// logic, so isValid reports only what the COM object returns for DispId 1.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        bool isValid();

        /// <summary>
        /// A property's getter and setter share one DispId and are told apart by the property-get
        /// or property-put flag passed to Invoke, so the DispId on the property and on both
        /// accessors must stay equal.
        /// </summary>
        [DispId(1001)]
        int size
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)]
            set;
        }
        /// <summary>
        /// IndexerName gives the CLR indexer the name "value", but dispatch uses DispId 2001, so
        /// renaming it would not change the COM call. Only the first index is required, and each
        /// index is marshalled as a VARIANT, so any value the caller passes goes through
        /// unconverted.
        /// </summary>
        [IndexerName("value"), DispId(2001)]
        string this[[MarshalAs(UnmanagedType.Struct), In] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [Optional, MarshalAs(UnmanagedType.Struct), In] object d3, [Optional, MarshalAs(UnmanagedType.Struct), In] object d4, [Optional, MarshalAs(UnmanagedType.Struct), In] object d5, [Optional, MarshalAs(UnmanagedType.Struct), In] object d6, [Optional, MarshalAs(UnmanagedType.Struct), In] object d7, [Optional, MarshalAs(UnmanagedType.Struct), In] object d8, [Optional, MarshalAs(UnmanagedType.Struct), In] object d9, [Optional, MarshalAs(UnmanagedType.Struct), In] object d10] { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2001)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2001)] [param: MarshalAs(UnmanagedType.BStr)] set; }

        /// <summary>
        /// This method and get_fileExtension carry different DispIds (2004 and 2006), so they reach
        /// two separate dispatch members even though they take the same arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFileExtension([MarshalAs(UnmanagedType.Struct), In] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [Optional, MarshalAs(UnmanagedType.Struct), In] object d3, [Optional, MarshalAs(UnmanagedType.Struct), In] object d4, [Optional, MarshalAs(UnmanagedType.Struct), In] object d5, [Optional, MarshalAs(UnmanagedType.Struct), In] object d6, [Optional, MarshalAs(UnmanagedType.Struct), In] object d7, [Optional, MarshalAs(UnmanagedType.Struct), In] object d8, [Optional, MarshalAs(UnmanagedType.Struct), In] object d9, [Optional, MarshalAs(UnmanagedType.Struct), In] object d10);

        /// <summary>
        /// The getter and setter of this flag both pass through DispId 17, so writing it changes
        /// only the COM object's state.
        /// </summary>
        [DispId(17)]
        bool hasChanged
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(17)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(17)]
            set;
        }
        /// <summary>
        /// The new extension comes first here and the indices follow, which is the reverse of
        /// set_fileExtension, where the value comes last.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2005)]
        void setFileExtension([MarshalAs(UnmanagedType.BStr), In] string value, [MarshalAs(UnmanagedType.Struct), In] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [Optional, MarshalAs(UnmanagedType.Struct), In] object d3, [Optional, MarshalAs(UnmanagedType.Struct), In] object d4, [Optional, MarshalAs(UnmanagedType.Struct), In] object d5, [Optional, MarshalAs(UnmanagedType.Struct), In] object d6, [Optional, MarshalAs(UnmanagedType.Struct), In] object d7, [Optional, MarshalAs(UnmanagedType.Struct), In] object d8, [Optional, MarshalAs(UnmanagedType.Struct), In] object d9, [Optional, MarshalAs(UnmanagedType.Struct), In] object d10);

        /// <summary>
        /// The result comes back as a BSTR and is marshalled into a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringAbsolute();
        /// <summary>
        /// The result is an IDispatch pointer typed as object, so callers must cast it to a
        /// matching interface or use late binding to call it.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(13)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedentLinks([Optional, MarshalAs(UnmanagedType.Struct), In] object reserved);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(14)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependentLinks([Optional, MarshalAs(UnmanagedType.Struct), In] object reserved);
        [DispId(18)]
        bool hide
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(18)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(18)]
            set;
        }
        /// <summary>
        /// Both VARIANT arguments are optional, so a call with no arguments is valid and leaves the
        /// defaults to the COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(11)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directPrecedents([Optional, MarshalAs(UnmanagedType.Struct), In] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct), In] object reserved);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(12)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directDependents([Optional, MarshalAs(UnmanagedType.Struct), In] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct), In] object reserved);
        /// <summary>
        /// The return value is a VARIANT unpacked into object, so its runtime type depends on what
        /// was stored, and callers must test it before casting.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(23)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMetadata([MarshalAs(UnmanagedType.BStr), In] string name);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(15)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedents([Optional, MarshalAs(UnmanagedType.Struct), In] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct), In] object reserved);

        /// <summary>
        /// BStr marshalling is declared on both the getter's return and the setter's parameter, so
        /// both directions of the string use BSTR.
        /// </summary>
        [DispId(2003)]
        string description
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2003)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2003)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// The index is a plain int sent as a 4-byte integer, unlike the VARIANT indices used by
        /// the indexer.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1002)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringEx(int index);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1003)]
        void fromStringEx([MarshalAs(UnmanagedType.BStr), In] string value, int index);
        /// <summary>
        /// fileName, encoding and the first index are all required; encoding is a VARIANT, so its
        /// accepted types are up to the COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2011)]
        void toFileAbsolute([MarshalAs(UnmanagedType.BStr), In] string fileName, [MarshalAs(UnmanagedType.Struct), In] object encoding, [MarshalAs(UnmanagedType.Struct), In] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [Optional, MarshalAs(UnmanagedType.Struct), In] object d3, [Optional, MarshalAs(UnmanagedType.Struct), In] object d4, [Optional, MarshalAs(UnmanagedType.Struct), In] object d5, [Optional, MarshalAs(UnmanagedType.Struct), In] object d6, [Optional, MarshalAs(UnmanagedType.Struct), In] object d7, [Optional, MarshalAs(UnmanagedType.Struct), In] object d8, [Optional, MarshalAs(UnmanagedType.Struct), In] object d9, [Optional, MarshalAs(UnmanagedType.Struct), In] object d10);

        /// <summary>
        /// This count is writable like every other property here, and setting it goes to the COM
        /// object through property-put on DispId 1006.
        /// </summary>
        [DispId(1006)]
        int numDimensions
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1006)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1006)]
            set;
        }
        /// <summary>
        /// The first argument is a typed int, while the other nine are optional VARIANTs, so only
        /// the first is converted to an integer before the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1009)]
        void setDimensions(int d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [Optional, MarshalAs(UnmanagedType.Struct), In] object d3, [Optional, MarshalAs(UnmanagedType.Struct), In] object d4, [Optional, MarshalAs(UnmanagedType.Struct), In] object d5, [Optional, MarshalAs(UnmanagedType.Struct), In] object d6, [Optional, MarshalAs(UnmanagedType.Struct), In] object d7, [Optional, MarshalAs(UnmanagedType.Struct), In] object d8, [Optional, MarshalAs(UnmanagedType.Struct), In] object d9, [Optional, MarshalAs(UnmanagedType.Struct), In] object d10);

        /// <summary>
        /// Each of these no-argument methods returns a BSTR or bool straight from the COM object,
        /// with no caching on the managed side.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getName();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFullName();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getType();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(20)]
        bool isInputToModel();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        bool isInput();
        /// <summary>
        /// toFile has the same signature as toFileAbsolute but uses DispId 2007, so it is a
        /// different dispatch member.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2007)]
        void toFile([MarshalAs(UnmanagedType.BStr), In] string fileName, [MarshalAs(UnmanagedType.Struct), In] object encoding, [MarshalAs(UnmanagedType.Struct), In] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [Optional, MarshalAs(UnmanagedType.Struct), In] object d3, [Optional, MarshalAs(UnmanagedType.Struct), In] object d4, [Optional, MarshalAs(UnmanagedType.Struct), In] object d5, [Optional, MarshalAs(UnmanagedType.Struct), In] object d6, [Optional, MarshalAs(UnmanagedType.Struct), In] object d7, [Optional, MarshalAs(UnmanagedType.Struct), In] object d8, [Optional, MarshalAs(UnmanagedType.Struct), In] object d9, [Optional, MarshalAs(UnmanagedType.Struct), In] object d10);

        /// <summary>
        /// Unlike toFile, fromFile takes no encoding argument, so the first index follows the file
        /// name directly.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2008)]
        void fromFile([MarshalAs(UnmanagedType.BStr), In] string fileName, [MarshalAs(UnmanagedType.Struct), In] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [Optional, MarshalAs(UnmanagedType.Struct), In] object d3, [Optional, MarshalAs(UnmanagedType.Struct), In] object d4, [Optional, MarshalAs(UnmanagedType.Struct), In] object d5, [Optional, MarshalAs(UnmanagedType.Struct), In] object d6, [Optional, MarshalAs(UnmanagedType.Struct), In] object d7, [Optional, MarshalAs(UnmanagedType.Struct), In] object d8, [Optional, MarshalAs(UnmanagedType.Struct), In] object d9, [Optional, MarshalAs(UnmanagedType.Struct), In] object d10);

        /// <summary>
        /// The owner is passed as an IDispatch pointer both ways, so the setter needs an object
        /// that implements IDispatch.
        /// </summary>
        [DispId(22)]
        object OwningComponent
        {
            [DispId(22), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(22)]
            [param: MarshalAs(UnmanagedType.IDispatch)]
            set;
        }
        /// <summary>
        /// The two enum arguments are sent as their underlying integer values, and value is a
        /// VARIANT whose type the caller chooses.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(21)]
        void setMetadata([MarshalAs(UnmanagedType.BStr), In] string name, MetadataType type, [MarshalAs(UnmanagedType.Struct), In] object value, MetadataAccess access, bool archive);
        [DispId(2013)]
        bool saveWithModel
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2013)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2013)]
            set;
        }
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(16)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependents([Optional, MarshalAs(UnmanagedType.Struct), In] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct), In] object reserved);
        /// <summary>
        /// dim is optional; getLength(int) and getLength() are both valid calls, and the omitted
        /// case is resolved by the COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1007)]
        int getLength([Optional, MarshalAs(UnmanagedType.Struct), In] object dim);
        /// <summary>
        /// length is a required int placed before the optional dim, so the order must not be
        /// swapped.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1008)]
        void setLength(int length, [Optional, MarshalAs(UnmanagedType.Struct), In] object dim);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringAbsoluteEx(int index);
        /// <summary>
        /// Because C# is case-sensitive, toString does not override Object.ToString; calling
        /// ToString() on the reference will not reach DispId 7.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(7)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toString();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(8)]
        void fromString([MarshalAs(UnmanagedType.BStr), In] string value);
        /// <summary>
        /// The getter and setter of this flag both pass through DispId 2002.
        /// </summary>
        [DispId(2002)]
        bool isBinary
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2002)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(2002)]
            set;
        }
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(19)]
        bool isInputToComponent();
        /// <summary>
        /// validate and invalidate have no arguments or results, so their effect can only be seen
        /// through calls such as isValid.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        void validate();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(10)]
        void invalidate();
        /// <summary>
        /// SpecialName together with DispId 2006 marks this as the property-get half of a
        /// parameterized property, yet C# still exposes it only as an ordinary method, since no
        /// matching property is declared.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2006), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_fileExtension([MarshalAs(UnmanagedType.Struct), In] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [Optional, MarshalAs(UnmanagedType.Struct), In] object d3, [Optional, MarshalAs(UnmanagedType.Struct), In] object d4, [Optional, MarshalAs(UnmanagedType.Struct), In] object d5, [Optional, MarshalAs(UnmanagedType.Struct), In] object d6, [Optional, MarshalAs(UnmanagedType.Struct), In] object d7, [Optional, MarshalAs(UnmanagedType.Struct), In] object d8, [Optional, MarshalAs(UnmanagedType.Struct), In] object d9, [Optional, MarshalAs(UnmanagedType.Struct), In] object d10);

        /// <summary>
        /// As the property-put half of DispId 2006, it takes the new string last (p10), after all
        /// ten indices, which is the order a property put with parameters uses.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2006), SpecialName]
        void set_fileExtension([MarshalAs(UnmanagedType.Struct), In] object d1, [Optional, MarshalAs(UnmanagedType.Struct), In] object d2, [Optional, MarshalAs(UnmanagedType.Struct), In] object d3, [Optional, MarshalAs(UnmanagedType.Struct), In] object d4, [Optional, MarshalAs(UnmanagedType.Struct), In] object d5, [Optional, MarshalAs(UnmanagedType.Struct), In] object d6, [Optional, MarshalAs(UnmanagedType.Struct), In] object d7, [Optional, MarshalAs(UnmanagedType.Struct), In] object d8, [Optional, MarshalAs(UnmanagedType.Struct), In] object d9, [Optional, MarshalAs(UnmanagedType.Struct), In] object d10, [MarshalAs(UnmanagedType.BStr), In] string p10);
    }
}
