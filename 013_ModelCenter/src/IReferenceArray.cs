/*
 * Declares a COM interface through which managed code drives an external array object whose
 * elements are read and written by int index. No member has a managed body, so every call goes
 * through the runtime's COM interop to the server. Values cross as BSTR strings, IDispatch object
 * pointers, VARIANTs, and plain int, double and bool values. Shape is read and changed through
 * size, numDimensions, getLength, setLength and setDimensions, and per-element text goes through
 * the Ex methods.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Casting a COM object to this interface asks it for this Guid, so the Guid must match the one
    /// the server exposes. InterfaceIsIDispatch sends every call through IDispatch::Invoke, so
    /// members are matched by DispId rather than by their order here.
    /// </summary>
    [ComImport, Guid("492AB501-6AA8-11D3-A519-00A024B5452E"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IReferenceArray
    {
        /// <summary>
        /// A property's getter and setter share one DispId, here 17, and IDispatch tells a read
        /// from a write by its call flags rather than by a second id.
        /// </summary>
        [DispId(17)]
        bool hasChanged { [MethodImpl(MethodImplOptions.InternalCall), DispId(17)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(17)] set; }

        [DispId(18)]
        bool hide { [MethodImpl(MethodImplOptions.InternalCall), DispId(18)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(18)] set; }

        /// <summary>
        /// Marshalled as IDispatch, the getter hands back a bare COM dispatch object, so callers
        /// must cast it to a known interface or late-bind against it.
        /// </summary>
        [DispId(22)]
        object OwningComponent { [MethodImpl(MethodImplOptions.InternalCall), DispId(22)] [return: MarshalAs(UnmanagedType.IDispatch)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(22)] [param: MarshalAs(UnmanagedType.IDispatch)] set; }

        /// <summary>
        /// Hex and decimal DispIds are the same to the runtime; 0x3e9 is 1001, and only the number
        /// has to match the server.
        /// </summary>
        [DispId(0x3e9)]
        int size { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3e9)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3e9)] set; }

        [DispId(0x3ee)]
        int numDimensions { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ee)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3ee)] set; }

        [DispId(0x7d3)]
        bool autoGrow { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x7d3)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x7d3)] set; }

        [DispId(1), MethodImpl(MethodImplOptions.InternalCall), PreserveSig]
        bool isValid();
        [DispId(2), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)]
        void validate();
        /// <summary>
        /// BStr marshalling copies the returned COM string into a managed string and frees the
        /// native one.
        /// </summary>
        [DispId(3), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
        string getName();
        [DispId(4), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
        string getFullName();
        [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(5)] [return: MarshalAs(UnmanagedType.BStr)]
        string getType();
        [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(6)]
        bool isInput();
        [return: MarshalAs(UnmanagedType.BStr)] [DispId(7), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)]
        string toString();
        [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(8)]
        void fromString([MarshalAs(UnmanagedType.BStr)] string value);
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall), PreserveSig] [return: MarshalAs(UnmanagedType.BStr)]
        string toStringAbsolute();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10), PreserveSig]
        void invalidate();
        /// <summary>
        /// Parameters marked Optional may be left out from C#, in which case Type.Missing is passed
        /// and reaches the server as a missing-argument VARIANT. MarshalAs Struct sends each
        /// supplied value as a VARIANT.
        /// </summary>
        [DispId(11), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)]
        object directPrecedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [return: MarshalAs(UnmanagedType.IDispatch)] [PreserveSig, MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        object directDependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [return: MarshalAs(UnmanagedType.IDispatch)] [PreserveSig, DispId(13), MethodImpl(MethodImplOptions.InternalCall)]
        object precedentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14), PreserveSig] [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [PreserveSig, MethodImpl(MethodImplOptions.InternalCall), DispId(15)] [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [return: MarshalAs(UnmanagedType.IDispatch)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10), PreserveSig]
        object dependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(0x13)]
        bool isInputToComponent();
        [DispId(0x14), MethodImpl(MethodImplOptions.InternalCall), PreserveSig]
        bool isInputToModel();
        /// <summary>
        /// The value goes across as a VARIANT whose type follows the boxed managed value; for
        /// example, a double becomes VT_R8 and a string becomes VT_BSTR.
        /// </summary>
        [DispId(0x15), MethodImpl(MethodImplOptions.InternalCall), PreserveSig]
        void setMetadata([MarshalAs(UnmanagedType.BStr)] string name, MetadataType type, [MarshalAs(UnmanagedType.Struct)] object value, MetadataAccess access, bool archive);
        /// <summary>
        /// The returned VARIANT is unpacked into a boxed managed object, so the caller must cast it
        /// to the expected type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(0x17)] [return: MarshalAs(UnmanagedType.Struct)]
        object getMetadata([MarshalAs(UnmanagedType.BStr)] string name);
        /// <summary>
        /// The Ex members work like toString, fromString and toStringAbsolute but address a single
        /// element through the extra index argument.
        /// </summary>
        [DispId(0x3ea), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
        string toStringEx(int index);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x3eb), PreserveSig]
        void fromStringEx([MarshalAs(UnmanagedType.BStr)] string value, int index);
        [PreserveSig, DispId(0x3ec), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
        string toStringAbsoluteEx(int index);
        /// <summary>
        /// When dim is omitted, it is passed as a missing VARIANT rather than as a number.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(0x3ef)]
        int getLength([Optional, MarshalAs(UnmanagedType.Struct)] object dim);
        [DispId(0x3f0), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)]
        void setLength(int length, [Optional, MarshalAs(UnmanagedType.Struct)] object dim);
        /// <summary>
        /// Only d1 is required. For example, setDimensions(3, 4) passes two sizes and leaves d3
        /// through d10 missing, so at most ten sizes can be given.
        /// </summary>
        [PreserveSig, DispId(0x3f1), MethodImpl(MethodImplOptions.InternalCall)]
        void setDimensions(int d1, [Optional, MarshalAs(UnmanagedType.Struct)] object d2, [Optional, MarshalAs(UnmanagedType.Struct)] object d3, [Optional, MarshalAs(UnmanagedType.Struct)] object d4, [Optional, MarshalAs(UnmanagedType.Struct)] object d5, [Optional, MarshalAs(UnmanagedType.Struct)] object d6, [Optional, MarshalAs(UnmanagedType.Struct)] object d7, [Optional, MarshalAs(UnmanagedType.Struct)] object d8, [Optional, MarshalAs(UnmanagedType.Struct)] object d9, [Optional, MarshalAs(UnmanagedType.Struct)] object d10);

        /// <summary>
        /// IndexerName renames the indexer in metadata to value, while C# still uses arr[i]. Its
        /// getter and setter share DispId 0x7d1.
        /// </summary>
        [IndexerName("value"), DispId(0x7d1)]
        double this[int index] { [DispId(0x7d1), MethodImpl(MethodImplOptions.InternalCall), PreserveSig] get; [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(0x7d1)] set; }

        /// <summary>
        /// This indexed property cannot be declared by name in C#, so it appears as a get_/set_
        /// method pair that shares DispId 0x7d2 and is called as plain methods.
        /// </summary>
        [DispId(0x7d2), PreserveSig, MethodImpl(MethodImplOptions.InternalCall), SpecialName] [return: MarshalAs(UnmanagedType.BStr)]
        string get_reference(int index);
        [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(0x7d2), SpecialName]
        void set_reference(int index, [MarshalAs(UnmanagedType.BStr)] string p1);
        [MethodImpl(MethodImplOptions.InternalCall), PreserveSig, DispId(0x7d4)]
        double getValue(int index);
        /// <summary>
        /// The value comes before the index. Because an int converts implicitly to double, a call
        /// such as setValue(5, 2) with swapped intent still compiles and writes 5 at index 2.
        /// </summary>
        [PreserveSig, DispId(0x7d5), MethodImpl(MethodImplOptions.InternalCall)]
        double setValue(double value, int index);
        [DispId(0x7d8), MethodImpl(MethodImplOptions.InternalCall), PreserveSig] [return: MarshalAs(UnmanagedType.IDispatch)]
        object createRefProp([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string type);
        /// <summary>
        /// Reads come back as VARIANTs through getRefPropValue, but setRefPropValue takes its value
        /// as a string, so a round trip needs conversion on the caller's side.
        /// </summary>
        [DispId(0x7d9), PreserveSig, MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)]
        object getRefPropValue([MarshalAs(UnmanagedType.BStr)] string name, int index);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x7da), PreserveSig]
        void setRefPropValue([MarshalAs(UnmanagedType.BStr)] string name, int index, [MarshalAs(UnmanagedType.BStr)] string value);
        [return: MarshalAs(UnmanagedType.Struct)] [PreserveSig, DispId(0x7db), MethodImpl(MethodImplOptions.InternalCall)]
        object getRefPropValueAbsolute([MarshalAs(UnmanagedType.BStr)] string name, int index);
        /// <summary>
        /// These are two getter-only indexed properties with no setter declared, and each returns a
        /// VARIANT that the caller must cast.
        /// </summary>
        [DispId(0x7dc), PreserveSig, MethodImpl(MethodImplOptions.InternalCall), SpecialName] [return: MarshalAs(UnmanagedType.Struct)]
        object get_referencedVariables(int index);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(0x7dd), PreserveSig] [return: MarshalAs(UnmanagedType.Struct)]
        object get_referencedVariable(int index);
        /// <summary>
        /// Along with toStringAbsoluteEx and getRefPropValueAbsolute, this is one of the Absolute
        /// reads, and each of them takes an element index.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x7de), PreserveSig]
        double getValueAbsolute(int index);
    }
}
