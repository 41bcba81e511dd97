/*
 * Declares dispatch-only COM interfaces that .NET code uses to talk to a COM server. IAddToModel
 * builds a component with inputs, outputs, methods and descriptive text, and then adds it. IArray
 * reads and writes an array variable as strings, resizes it, reshapes it and walks its links, and
 * IAssemblies is a counted collection read through VARIANTs. The runtime binds each member to the
 * server by its DispId, not by where it is declared, so every id must match the server's. Strings
 * cross as BSTR, object parameters as VARIANT, and object results as IDispatch references that
 * callers use through dynamic or cast to a matching interface.
 */
using System;
using System.Runtime.InteropServices;

namespace ModelCenter
{
    /// <summary>
    /// The properties prevalidateInputs and autoRun have ids 7 and 8 even though they are declared
    /// first, while addToModel has id 1; the server sees only these ids. Declaration order does not
    /// affect binding, but changing an id makes the call reach a different server member.
    /// </summary>
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("6B3DCC47-6475-411C-977E-337F73A43771")]
    public interface IAddToModel
    {
        [DispId(7)]
        bool prevalidateInputs { get; set; }
        [DispId(8)]
        bool autoRun { get; set; }
        [DispId(1)]
        void addToModel();
        [DispId(2)]
        void updateComponent();
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getComponent();
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getRegID();
        /// <summary>
        /// name and type are required BSTRs, and value is an optional VARIANT. When a C# caller
        /// leaves value out, the runtime sends Type.Missing, which arrives as a VT_ERROR VARIANT
        /// holding DISP_E_PARAMNOTFOUND. The result is a bare IDispatch reference, so its members
        /// are reached only through dynamic or a cast.
        /// </summary>
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object addInput([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string type, [Optional(), MarshalAs(UnmanagedType.Struct)] object value);
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object addOutput([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string type, [Optional(), MarshalAs(UnmanagedType.Struct)] object value);
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getProgID();
        [DispId(10)]
        void setAuthor([MarshalAs(UnmanagedType.BStr)] string author);
        [DispId(11)]
        void setDescription([MarshalAs(UnmanagedType.BStr)] string description);
        [DispId(12)]
        void setVersion([MarshalAs(UnmanagedType.BStr)] string version);
        [DispId(13)]
        void setHelpURL([MarshalAs(UnmanagedType.BStr)] string helpURL);
        [DispId(14)]
        void setKeywords([MarshalAs(UnmanagedType.BStr)] string keywords);
        [DispId(15)]
        void clearBusyFlag();
        /// <summary>
        /// addToModel (id 1), addToModel2 (id 16) and addToModel3 (id 22) are separate server entry
        /// points. The first returns nothing, the second returns a bool, and the third takes a
        /// suggested name and returns a BSTR.
        /// </summary>
        [DispId(16)]
        bool addToModel2();
        [DispId(17)]
        void setComponentRequirements([MarshalAs(UnmanagedType.BStr)] string compReq);
        [DispId(18)]
        void setIcon([MarshalAs(UnmanagedType.BStr)] string iconFile);
        /// <summary>
        /// name is required and displayName is an optional VARIANT, so a caller may pass a string
        /// or leave it out.
        /// </summary>
        [DispId(19)]
        void addMethod([MarshalAs(UnmanagedType.BStr)] string name, [Optional(), MarshalAs(UnmanagedType.Struct)] object displayName);
        /// <summary>
        /// addInput2 and addOutput2 insert a classURL BSTR before the optional value. Dispatch
        /// arguments are matched by position, so value has to stay fourth.
        /// </summary>
        [DispId(20)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object addInput2([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string type, [MarshalAs(UnmanagedType.BStr)] string classURL, [Optional(), MarshalAs(UnmanagedType.Struct)] object value);
        [DispId(21)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object addOutput2([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string type, [MarshalAs(UnmanagedType.BStr)] string classURL, [Optional(), MarshalAs(UnmanagedType.Struct)] object value);
        [DispId(22)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string addToModel3([MarshalAs(UnmanagedType.BStr)] string suggestedName);
    }

    /// <summary>
    /// Members use two id ranges. Ids 1 to 23 cover name, type, validity, string, link and metadata
    /// calls, and ids 1001 to 1013 cover size, dimension and per-element calls. Within each range
    /// the ids do not follow declaration order; for example, hasChanged is 17 and OwningComponent
    /// is 22.
    /// </summary>
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("6CBF1A48-679A-11D3-A518-00A024B5452E")]
    public interface IArray
    {
        [DispId(17)]
        bool hasChanged { get; set; }
        [DispId(18)]
        bool hide { get; set; }
        /// <summary>
        /// Both the getter and the setter marshal the value as an IDispatch pointer, so any object
        /// assigned here must be exposable through IDispatch.
        /// </summary>
        [DispId(22)]
        object OwningComponent { [return: MarshalAs(UnmanagedType.IDispatch)] get; [param: MarshalAs(UnmanagedType.IDispatch)] set; }
        /// <summary>
        /// size, numDimensions and length are plain int properties. getSize, setSize, getLength and
        /// setLength also take an optional VARIANT dim, so a caller can either name a dimension or
        /// omit it.
        /// </summary>
        [DispId(1001)]
        int size { get; set; }
        [DispId(1005)]
        bool autoSize { get; set; }
        [DispId(1006)]
        int numDimensions { get; set; }
        [DispId(1010)]
        int length { get; set; }
        [DispId(1)]
        bool isValid();
        [DispId(2)]
        void validate();
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getName();
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFullName();
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getType();
        [DispId(6)]
        bool isInput();
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toString();
        [DispId(8)]
        void fromString([MarshalAs(UnmanagedType.BStr)] string value);
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringAbsolute();
        [DispId(10)]
        void invalidate();
        /// <summary>
        /// followSuspended and reserved are optional VARIANTs, and each of the six graph queries
        /// returns an IDispatch object rather than a typed list.
        /// </summary>
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directPrecedents([Optional(), MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional(), MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directDependents([Optional(), MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional(), MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(13)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedentLinks([Optional(), MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(14)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependentLinks([Optional(), MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(15)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object precedents([Optional(), MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional(), MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(16)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object dependents([Optional(), MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional(), MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(19)]
        bool isInputToComponent();
        [DispId(20)]
        bool isInputToModel();
        /// <summary>
        /// value is a VARIANT, so any automation type can be stored. The MetadataType and
        /// MetadataAccess arguments cross as their integer values. getMetadata returns a VARIANT
        /// that reaches managed code as a boxed value, which the caller must type-check before
        /// casting.
        /// </summary>
        [DispId(21)]
        void setMetadata([MarshalAs(UnmanagedType.BStr)] string name, MetadataType type, [MarshalAs(UnmanagedType.Struct)] object value, MetadataAccess access, bool archive);
        [DispId(23)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMetadata([MarshalAs(UnmanagedType.BStr)] string name);
        /// <summary>
        /// The Ex variants take an int index and work on one element, unlike toString, fromString
        /// and toStringAbsolute, which take no index.
        /// </summary>
        [DispId(1002)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringEx(int index);
        [DispId(1003)]
        void fromStringEx([MarshalAs(UnmanagedType.BStr)] string value, int index);
        [DispId(1004)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toStringAbsoluteEx(int index);
        [DispId(1007)]
        int getLength([Optional(), MarshalAs(UnmanagedType.Struct)] object dim);
        [DispId(1008)]
        void setLength(int length, [Optional(), MarshalAs(UnmanagedType.Struct)] object dim);
        /// <summary>
        /// d1 is a required int and d2 to d10 are optional VARIANTs, so one call sets at most ten
        /// dimensions. For example, setDimensions(3, 4) sends d1 = 3, d2 = 4, and Missing for d3
        /// through d10.
        /// </summary>
        [DispId(1009)]
        void setDimensions(int d1, [Optional(), MarshalAs(UnmanagedType.Struct)] object d2, [Optional(), MarshalAs(UnmanagedType.Struct)] object d3, [Optional(), MarshalAs(UnmanagedType.Struct)] object d4, [Optional(), MarshalAs(UnmanagedType.Struct)] object d5, [Optional(), MarshalAs(UnmanagedType.Struct)] object d6, [Optional(), MarshalAs(UnmanagedType.Struct)] object d7, [Optional(), MarshalAs(UnmanagedType.Struct)] object d8, [Optional(), MarshalAs(UnmanagedType.Struct)] object d9, [Optional(), MarshalAs(UnmanagedType.Struct)] object d10);
        [DispId(1011)]
        int getSize([Optional(), MarshalAs(UnmanagedType.Struct)] object dim);
        [DispId(1012)]
        void setSize(int length, [Optional(), MarshalAs(UnmanagedType.Struct)] object dim);
        /// <summary>
        /// The dimensions come back as a single VARIANT. A SAFEARRAY in it reaches managed code as
        /// a .NET array, so callers should test the runtime type before indexing.
        /// </summary>
        [DispId(1013)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getDimensions();
    }

    /// <summary>
    /// setAssemblyStyle and getAssemblyStyle in IModelCenter pass this enum as its int value.
    /// </summary>
    public enum AssemblyStyle
    {
        /// <summary>
        /// COLLAPSED is 0 and EXPANDED is 1.
        /// </summary>
        ASSEMBLY_STYLE_COLLAPSED,
        ASSEMBLY_STYLE_EXPANDED,
        /// <summary>
        /// An implicit member continues from the previous explicit value. CLASSIC is 100, so
        /// N_SQUARED becomes 101 and AUTO_N_SQUARED becomes 102.
        /// </summary>
        ASSEMBLY_STYLE_CLASSIC = 100,
        ASSEMBLY_STYLE_N_SQUARED,
        ASSEMBLY_STYLE_AUTO_N_SQUARED,
        /// <summary>
        /// 0x00010000 is 65536. It fits in an int, so the unchecked cast changes nothing.
        /// </summary>
        ASSEMBLY_STYLE_FORCE_32_BITS = unchecked((int)0x00010000)
    }

    /// <summary>
    /// Count is a read-write VARIANT property rather than an int, so callers convert it before
    /// using it as a number. Item takes a VARIANT id and returns a VARIANT, and neither the type of
    /// id nor the type of the result is fixed by this declaration.
    /// </summary>
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("0D132C3C-CA70-11D5-A008-0010A4C22C0F")]
    public interface IAssemblies
    {
        [DispId(1)]
        object Count { [return: MarshalAs(UnmanagedType.Struct)] get; [param: MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object Item([MarshalAs(UnmanagedType.Struct)] object id);
    }
}
