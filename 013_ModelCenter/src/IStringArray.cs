/*
 * Declares the managed view of a COM dispatch interface for a string array object, so .NET code
 * can call into an unmanaged object without any managed implementation. Every member is reached by
 * its DispId through IDispatch rather than by vtable slot, so the order of declarations has no
 * effect on which member is called. DispIds 1–23 cover members shared with other value types, such
 * as naming, validity, dependency graphs and metadata. DispIds 1001–1009 cover array shape, and
 * 2001–2009 cover string element access by up to ten indices.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ModelCenter
{
	/// <summary>
	/// ComImport with this Guid means instances come only from casting an existing COM object; the
	/// Guid must match the interface ID the server registers, or the cast fails.
	/// InterfaceIsIDispatch routes each call through IDispatch::Invoke using the DispId.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
	[Guid("6CBF1A4C-679A-11D3-A518-00A024B5452E")]
	[ComImport]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface IStringArray
	{
		/// <summary>
		/// The property and both of its accessors carry the same DispId because IDispatch gets and
		/// puts a property under one identifier. Changing one accessor's DispId without the others
		/// would split the get and put across different server members.
		/// </summary>
		[DispId(17)]
		bool hasChanged
		{
			[DispId(17)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(17)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			set;
		}

		[DispId(18)]
		bool hide
		{
			[DispId(18)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(18)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			set;
		}

		/// <summary>
		/// The owning object crosses as a raw IDispatch pointer typed as object. Callers must cast
		/// it to a matching dispatch interface to use it, and a set must pass something the runtime
		/// can marshal as IDispatch.
		/// </summary>
		[DispId(22)]
		object OwningComponent
		{
			[DispId(22)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.IDispatch)]
			get;
			[DispId(22)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: MarshalAs(UnmanagedType.IDispatch)]
			set;
		}

		/// <summary>
		/// The size and numDimensions properties are both writable here, alongside setLength and
		/// setDimensions. Whatever the server does when one is set is not visible from this
		/// declaration.
		/// </summary>
		[DispId(1001)]
		int size
		{
			[DispId(1001)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(1001)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			set;
		}

		[DispId(1006)]
		int numDimensions
		{
			[DispId(1006)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(1006)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			set;
		}

		/// <summary>
		/// Strings in this interface are marshaled as BSTRs in both directions. A null managed
		/// string therefore reaches the server as a null BSTR, not as an empty string.
		/// </summary>
		[DispId(2002)]
		string description
		{
			[DispId(2002)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(2002)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		[DispId(2003)]
		string enumAliases
		{
			[DispId(2003)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(2003)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		[DispId(2004)]
		string enumValues
		{
			[DispId(2004)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(2004)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// MethodImpl InternalCall marks these as runtime-provided stubs, so there is no C# body to
		/// step into when debugging. The behaviour lives entirely in the COM server.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		bool isValid();

		[DispId(2)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void validate();

		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string getName();

		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string getFullName();

		[DispId(5)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string getType();

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(6)]
		bool isInput();

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(7)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string toString();

		/// <summary>
		/// This is the only whole-value write among DispIds 1–23. Its BSTR argument is the same
		/// form toString returns, and fromStringEx at DispId 1003 is the per-index counterpart.
		/// </summary>
		[DispId(8)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void fromString([MarshalAs(UnmanagedType.BStr)] string value);

		[DispId(9)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string toStringAbsolute();

		[DispId(10)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void invalidate();

		/// <summary>
		/// The optional VARIANT arguments are declared without defaults, so C# callers may omit
		/// them. The object returned is another dispatch object that must be cast before use.
		/// </summary>
		[DispId(11)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object directPrecedents([Optional] [MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional] [MarshalAs(UnmanagedType.Struct)] object reserved);

		[DispId(12)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object directDependents([Optional] [MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional] [MarshalAs(UnmanagedType.Struct)] object reserved);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(13)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object precedentLinks([Optional] [MarshalAs(UnmanagedType.Struct)] object reserved);

		[DispId(14)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object dependentLinks([Optional] [MarshalAs(UnmanagedType.Struct)] object reserved);

		[DispId(15)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object precedents([Optional] [MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional] [MarshalAs(UnmanagedType.Struct)] object reserved);

		[DispId(16)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object dependents([Optional] [MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional] [MarshalAs(UnmanagedType.Struct)] object reserved);

		[DispId(19)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		bool isInputToComponent();

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(20)]
		bool isInputToModel();

		/// <summary>
		/// The value argument is a VARIANT, so any marshalable managed value may be passed. The
		/// name, MetadataType, MetadataAccess and archive flag are forwarded to the server
		/// unchanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(21)]
		void setMetadata([MarshalAs(UnmanagedType.BStr)] string name, MetadataType type, [MarshalAs(UnmanagedType.Struct)] object value, MetadataAccess access, bool archive);

		/// <summary>
		/// The result is an unwrapped VARIANT, so its runtime type depends on what was stored.
		/// Callers should check the type before casting.
		/// </summary>
		[DispId(23)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object getMetadata([MarshalAs(UnmanagedType.BStr)] string name);

		/// <summary>
		/// These Ex variants take a plain int index rather than VARIANT indices, unlike the value
		/// accessors at DispIds 2001–2009. Only one position can be addressed this way, not a
		/// multi-dimensional coordinate.
		/// </summary>
		[DispId(1002)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string toStringEx(int index);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(1003)]
		void fromStringEx([MarshalAs(UnmanagedType.BStr)] string value, int index);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(1004)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string toStringAbsoluteEx(int index);

		/// <summary>
		/// The dimension argument is an optional VARIANT. Omitting it leaves the choice of
		/// dimension to the server.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(1007)]
		int getLength([Optional] [MarshalAs(UnmanagedType.Struct)] object dim);

		[DispId(1008)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void setLength(int length, [Optional] [MarshalAs(UnmanagedType.Struct)] object dim);

		/// <summary>
		/// Only the first extent d1 is a required int, and the nine further extents are optional
		/// VARIANTs. A call with three arguments, for example setDimensions(2, 3, 4), supplies
		/// three extents and omits the rest.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(1009)]
		void setDimensions(int d1, [Optional] [MarshalAs(UnmanagedType.Struct)] object d2, [Optional] [MarshalAs(UnmanagedType.Struct)] object d3, [Optional] [MarshalAs(UnmanagedType.Struct)] object d4, [Optional] [MarshalAs(UnmanagedType.Struct)] object d5, [Optional] [MarshalAs(UnmanagedType.Struct)] object d6, [Optional] [MarshalAs(UnmanagedType.Struct)] object d7, [Optional] [MarshalAs(UnmanagedType.Struct)] object d8, [Optional] [MarshalAs(UnmanagedType.Struct)] object d9, [Optional] [MarshalAs(UnmanagedType.Struct)] object d10);

		/// <summary>
		/// IndexerName("value") gives the indexer the member name that the dispatch server and
		/// other languages see. C# code still writes arr[i] or arr[i, j], and the DispId 2001
		/// accessors carry the call.
		/// </summary>
		[IndexerName("value")]
		[DispId(2001)]
		string this[[MarshalAs(UnmanagedType.Struct)] object d1, [Optional] [MarshalAs(UnmanagedType.Struct)] object d2, [Optional] [MarshalAs(UnmanagedType.Struct)] object d3, [Optional] [MarshalAs(UnmanagedType.Struct)] object d4, [Optional] [MarshalAs(UnmanagedType.Struct)] object d5, [Optional] [MarshalAs(UnmanagedType.Struct)] object d6, [Optional] [MarshalAs(UnmanagedType.Struct)] object d7, [Optional] [MarshalAs(UnmanagedType.Struct)] object d8, [Optional] [MarshalAs(UnmanagedType.Struct)] object d9, [Optional] [MarshalAs(UnmanagedType.Struct)] object d10]
		{
			[DispId(2001)]
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(2001)]
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>
		/// This is the method form of the indexer getter, for callers that cannot use the indexer.
		/// It takes the same ten VARIANT index slots with only d1 required.
		/// </summary>
		[DispId(2005)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string getValue([MarshalAs(UnmanagedType.Struct)] object d1, [Optional] [MarshalAs(UnmanagedType.Struct)] object d2, [Optional] [MarshalAs(UnmanagedType.Struct)] object d3, [Optional] [MarshalAs(UnmanagedType.Struct)] object d4, [Optional] [MarshalAs(UnmanagedType.Struct)] object d5, [Optional] [MarshalAs(UnmanagedType.Struct)] object d6, [Optional] [MarshalAs(UnmanagedType.Struct)] object d7, [Optional] [MarshalAs(UnmanagedType.Struct)] object d8, [Optional] [MarshalAs(UnmanagedType.Struct)] object d9, [Optional] [MarshalAs(UnmanagedType.Struct)] object d10);

		/// <summary>
		/// The new value comes first and the indices follow it, which is the reverse of a natural
		/// arr[i] = v reading. Swapping the arguments would still compile because both are
		/// marshalable types.
		/// </summary>
		[DispId(2006)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void setValue([MarshalAs(UnmanagedType.BStr)] string value, [MarshalAs(UnmanagedType.Struct)] object d1, [Optional] [MarshalAs(UnmanagedType.Struct)] object d2, [Optional] [MarshalAs(UnmanagedType.Struct)] object d3, [Optional] [MarshalAs(UnmanagedType.Struct)] object d4, [Optional] [MarshalAs(UnmanagedType.Struct)] object d5, [Optional] [MarshalAs(UnmanagedType.Struct)] object d6, [Optional] [MarshalAs(UnmanagedType.Struct)] object d7, [Optional] [MarshalAs(UnmanagedType.Struct)] object d8, [Optional] [MarshalAs(UnmanagedType.Struct)] object d9, [Optional] [MarshalAs(UnmanagedType.Struct)] object d10);

		/// <summary>
		/// The whole array crosses as a single VARIANT, so callers receive an object and must
		/// inspect its runtime type. Whether it matches the current dimensions is up to the server.
		/// </summary>
		[DispId(2007)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object getArray();

		/// <summary>
		/// The argument is marshaled as a VARIANT, so the managed object must be convertible to
		/// one.
		/// </summary>
		[DispId(2008)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		void setArray([MarshalAs(UnmanagedType.Struct)] object array);

		/// <summary>
		/// This takes the same index slots as getValue and has its own DispId, 2009. It pairs with
		/// toStringAbsolute and toStringAbsoluteEx, the absolute forms among DispIds 1–23 and
		/// 1001–1009.
		/// </summary>
		[DispId(2009)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string getValueAbsolute([MarshalAs(UnmanagedType.Struct)] object d1, [Optional] [MarshalAs(UnmanagedType.Struct)] object d2, [Optional] [MarshalAs(UnmanagedType.Struct)] object d3, [Optional] [MarshalAs(UnmanagedType.Struct)] object d4, [Optional] [MarshalAs(UnmanagedType.Struct)] object d5, [Optional] [MarshalAs(UnmanagedType.Struct)] object d6, [Optional] [MarshalAs(UnmanagedType.Struct)] object d7, [Optional] [MarshalAs(UnmanagedType.Struct)] object d8, [Optional] [MarshalAs(UnmanagedType.Struct)] object d9, [Optional] [MarshalAs(UnmanagedType.Struct)] object d10);
	}
}
