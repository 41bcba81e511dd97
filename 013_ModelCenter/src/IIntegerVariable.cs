/*
 * Declares two late-bound COM interfaces so managed code can call members on objects supplied by a
 * COM server. One covers an int value with bounds, units, format strings, enum strings, dependency
 * queries and metadata. The other takes named inputs and outputs, per-run string values and run
 * settings, then submits, waits, halts or resumes. Neither holds code: the runtime forwards each
 * member to IDispatch::Invoke on the wrapped COM object and picks the member by its DispId.
 * Strings cross as BSTRs, object references as IDispatch pointers, and loosely typed arguments as
 * VARIANTs.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace ModelCenter
{
    /// <summary>
    /// The Guid is the interface ID checked when a COM object is cast to this type.
    /// InterfaceIsIDispatch sends every call through Invoke instead of a vtable slot, so the order
    /// of members here does not matter. Each DispId must match the number the server assigns, or
    /// the call reaches a different member or fails.
    /// </summary>
    [Guid("985910ED-C34D-11D2-A4E8-00A024B5452E"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IIntegerVariable
    {

        /// <summary>
        /// Getter and setter share DispId 17, and Invoke tells them apart by its property-get or
        /// property-put flag. Both accessors must therefore carry the same number as the property.
        /// </summary>
        [DispId(17)]
        bool hasChanged
        {
            // InternalCall marks the accessor as having no managed body; the runtime supplies the
            // call through the COM wrapper.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(17)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(17)]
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
        /// The object reference crosses as an IDispatch pointer both ways, so a read yields a
        /// runtime callable wrapper around the server's object rather than a managed copy.
        /// </summary>
        [DispId(22)]
        object OwningComponent
        {
            [return: MarshalAs(UnmanagedType.IDispatch)]
            [DispId(22)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(22)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: MarshalAs(UnmanagedType.IDispatch)]
            set;
        }
        /// <summary>
        /// Members for the int value itself use DispIds from 1001 up, while the other members here
        /// use 1 to 23. The int crosses Invoke as a 32-bit signed VARIANT.
        /// </summary>
        [DispId(1001)]
        int value
        {
            [DispId(1001)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1001)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }
        [DispId(1017)]
        int valueAbsolute
        {
            [DispId(1017)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1017)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// No rule tying lowerBound, upperBound and value together appears in this declaration, so
        /// any range checking happens inside the COM object.
        /// </summary>
        [DispId(1002)]
        int lowerBound
        {
            [DispId(1002)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1002)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }
        [DispId(1003)]
        int upperBound
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1003)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1003)]
            set;
        }
        /// <summary>
        /// Each read builds a new managed string from the returned BSTR, so it must be reread after
        /// the server changes it.
        /// </summary>
        [DispId(1004)]
        string units
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1004)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1004)]
            [param: MarshalAs(UnmanagedType.BStr)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }
        [DispId(1005)]
        string description
        {
            [DispId(1005)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1005)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// Both enum properties are single strings whose inner layout is set by the server, not by
        /// this declaration.
        /// </summary>
        [DispId(1006)]
        string enumValues
        {
            [DispId(1006)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1006)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        [DispId(1007)]
        string enumAliases
        {
            [DispId(1007)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [param: MarshalAs(UnmanagedType.BStr)]
            [DispId(1007)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }
        [DispId(1011)]
        string format
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1011)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1011)]
            [param: MarshalAs(UnmanagedType.BStr)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }



        /// <summary>
        /// The bool result arrives inside a VARIANT as a VARIANT_BOOL and the marshaller turns it
        /// into true or false.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        bool isValid();
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void validate();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(3)]
        string getName();
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFullName();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getType();
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        bool isInput();
        [DispId(7)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toString();
        /// <summary>
        /// The text is passed as a BSTR, and the declaration puts no format rule on it.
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
        /// Both parameters are Optional VARIANTs. When a C# caller leaves them out, Type.Missing is
        /// passed and marshalled as a not-found argument, leaving the default to the server. The
        /// result comes back as a bare IDispatch wrapper, so its members can be reached only
        /// through dynamic or another interface.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        object directPrecedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object directDependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        /// <summary>
        /// Takes only the Optional reserved VARIANT; the followSuspended argument of
        /// directPrecedents is absent here and in dependentLinks.
        /// </summary>
        [DispId(13)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object precedentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        object dependentLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        object precedents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(16)]
        object dependents([Optional, MarshalAs(UnmanagedType.Struct)] object followSuspended, [Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(19)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        bool isInputToComponent();
        [DispId(20)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isInputToModel();
        /// <summary>
        /// value is a VARIANT, so it accepts any boxed value the marshaller can convert. Unlike the
        /// Optional parameters above, all five arguments here must be supplied.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        void setMetadata([MarshalAs(UnmanagedType.BStr)] string name, MetadataType type, [MarshalAs(UnmanagedType.Struct)] object value, MetadataAccess access, bool archive);
        /// <summary>
        /// The returned VARIANT is unpacked into a boxed .NET value, so callers must cast it or
        /// test its runtime type.
        /// </summary>
        [DispId(23)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMetadata([MarshalAs(UnmanagedType.BStr)] string name);

        /// <summary>
        /// The only method of this interface that takes an int argument; the int-typed value is
        /// otherwise read and written through the value property.
        /// </summary>
        [DispId(1008), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setInitialValue(int value);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1009)]
        bool hasLowerBound();
        [DispId(1010), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool hasUpperBound();
        [DispId(1012), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string toFormattedString();
        [DispId(1013)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void fromFormattedString([MarshalAs(UnmanagedType.BStr)] string value);
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1014)]
        string toFormattedStringAbsolute();
        [DispId(1015), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void clearUpperBound();
        [DispId(1016)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void clearLowerBound();
    }

    /// <summary>
    /// IJobManager has its own interface ID. A server object can be cast to it only if its
    /// QueryInterface accepts this Guid; otherwise the cast throws InvalidCastException.
    /// </summary>
    [Guid("0C0D84B7-8376-4A71-AD4F-862AAD1BCE51"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IJobManager
    {
        /// <summary>
        /// Names and labels are added in pairs. They are read back by index through getInput and
        /// getInputLabel, with getNumInputs giving the count.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void addInput([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string label);

        /// <summary>
        /// run picks the row and name the input. The value always travels as a string, whatever the
        /// type of the variable it feeds.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setInput(int run, [MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string value);
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        [DispId(3)]
        void addOutput([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string label);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        bool getValidateAll();
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setValidateAll(bool flag);
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        int getNumRuns();
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        [DispId(7)]
        void setNumRuns(int numRuns);
        /// <summary>
        /// dataCollector crosses as IDispatch, so a managed object passed here reaches the server
        /// through a COM callable wrapper. description and fireAndForget are Optional VARIANTs that
        /// become Type.Missing when omitted.
        /// </summary>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void submit([MarshalAs(UnmanagedType.IDispatch)] object dataCollector, [MarshalAs(UnmanagedType.Struct), Optional] object description, [Optional, MarshalAs(UnmanagedType.Struct)] object fireAndForget);
        /// <summary>
        /// Takes no arguments and returns nothing, so results of the submitted runs have to be read
        /// through other members afterwards.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        void waitForJobCompletion();
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void addRerun(int run);
        /// <summary>
        /// The parameter shares the method's name, which C# allows; the bool crosses as a
        /// VARIANT_BOOL.
        /// </summary>
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void halt(bool halt);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        int getNumInputs();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(13)]
        int getNumOutputs();
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getInput(int index);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(15)]
        string getOutput(int index);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(16)]
        string getInputLabel(int index);
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig), DispId(17)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getOutputLabel(int index);
        /// <summary>
        /// getNumThreads and setNumThreads form a get/set pair, and getRunInParallel and
        /// setRunInParallel form another, declared as methods rather than a property like
        /// wasHalted.
        /// </summary>
        [DispId(18), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        int getNumThreads();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        bool getRunInParallel();
        [DispId(20)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setNumThreads(int numThreads);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        void setRunInParallel(bool runInParallel);
        /// <summary>
        /// Unlike clearCache, this returns a bool from the server alongside taking one.
        /// </summary>
        [DispId(22), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool enableCache(bool enable);
        [DispId(23)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void clearCache();
        /// <summary>
        /// names and values are VARIANTs, so they can carry single values or arrays in whatever
        /// form the server accepts; the int index is returned directly.
        /// </summary>
        [DispId(24)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        int getRunIndex([MarshalAs(UnmanagedType.Struct)] object names, [MarshalAs(UnmanagedType.Struct)] object values);
        /// <summary>
        /// DispIds in this block run 27, 29, then 28 for wasHalted. Calls bind by number, so the
        /// sequence is harmless, but each number must stay as declared.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(27)]
        void resume([MarshalAs(UnmanagedType.IDispatch)] object dataHistory);
        /// <summary>
        /// All three arguments cross as BSTRs, so non-string values must be formatted by the
        /// caller.
        /// </summary>
        [DispId(29)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void setCustomMetadata([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string key, [MarshalAs(UnmanagedType.BStr)] string value);

        /// <summary>
        /// Unlike the get/set method pairs above, this is a property: getter and setter share
        /// DispId 28 and are told apart by the Invoke flag.
        /// </summary>
        [DispId(28)]
        bool wasHalted
        {
            [DispId(28)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(28)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }

    }
}
