/*
 * Declares four COM dispatch interfaces, IBooleanVariable, ICachePin, IComponent and IComponents,
 * so that C# code can call objects supplied by a COM server. No member has a managed body. The
 * runtime routes every call through IDispatch::Invoke with the member's DispId, so those numbers
 * and each interface GUID must agree with the server, while the order of declaration does not
 * matter. Objects come back as IDispatch or VARIANT-typed object values. A caller reaches the
 * typed interfaces by casting those values, and the cast asks the COM object for the target
 * interface's GUID. Strings cross as BSTRs, and object parameters marked Optional may be left out
 * in C#, which then sends a missing-argument marker.
 */
namespace ModelCenter
{
    /// <summary>
    /// ComImport tells the runtime never to construct this type itself. The GUID is the interface
    /// ID used in QueryInterface when a COM object is cast to IBooleanVariable, so changing it
    /// makes such casts throw InvalidCastException. InterfaceIsIDispatch sends every call through
    /// Invoke by DispId instead of through vtable slots.
    /// </summary>
    [
        System.Runtime.InteropServices.ComImport(),
        System.Runtime.InteropServices.Guid("985910EA-C34D-11D2-A4E8-00A024B5452E"),
        System.Runtime.InteropServices.InterfaceType(
        System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch),
        System.Runtime.InteropServices.TypeLibType(
        System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)
    ]
    public interface IBooleanVariable
    {

        /// <summary>
        /// The getter and setter share DISPID 17, and COM tells them apart by the invoke kind,
        /// property-get or property-put. The bool crosses as a VARIANT_BOOL, where true is -1 and
        /// false is 0.
        /// </summary>
        [System.Runtime.InteropServices.DispId(17)]
        bool hasChanged
        {
            // InternalCall marks the accessor as having no managed body, so the runtime supplies
            // the call to the COM object.
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(17)]
            get;
            // Assigning the property sends a property-put with the same DISPID 17, so reading and
            // writing reach the same server member.
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(17)]
            set;
        }

        /// <summary>
        /// This has the same get/put pairing as hasChanged, but under DISPID 18. A wrong number
        /// here would reach a different server member or none at all.
        /// </summary>
        [System.Runtime.InteropServices.DispId(18)]
        bool hide
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(18)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(18)]
            set;
        }

        /// <summary>
        /// The value is marshaled as IDispatch, so C# receives a runtime callable wrapper. To use
        /// it as a typed object, cast it, for example to IComponent. The cast succeeds only if the
        /// object answers QueryInterface for that GUID, and using "as" yields null instead of
        /// throwing.
        /// </summary>
        [System.Runtime.InteropServices.DispId(22)]
        object OwningComponent
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(22)]
            [return: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            get;
            // On assignment, a managed object is handed to the server through its IDispatch
            // interface.
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(22)]
            [param: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            set;
        }

        /// <summary>
        /// DISPID 1001 carries the variable's bool as a VARIANT_BOOL in both directions. Reading
        /// and writing are separate Invoke round trips, so nothing is cached on the managed side.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1001)]
        bool value
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(1001)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(1001)]
            set;
        }

        /// <summary>
        /// This is a separate DISPID, 1004, from value. Reading or writing one property makes no
        /// client-side call to the other, so any link between them lives in the COM object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1004)]
        bool valueAbsolute
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(1004)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(1004)]
            set;
        }

        /// <summary>
        /// On get, the marshaler turns the returned BSTR into a managed string and frees the BSTR.
        /// On set, it allocates a BSTR copy of the managed string for the duration of the call.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1002)]
        string description
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(1002)]
            [return: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(1002)]
            [param: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Methods carry PreserveSig as well as InternalCall, while the property accessors carry
        /// only InternalCall. The call is sent as a method invoke under DISPID 1, not as a
        /// property-get.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        bool isValid();

        /// <summary>
        /// validate, isValid and invalidate use DISPIDs 2, 1 and 10. Nothing on the managed side
        /// enforces an order between them, so any required sequence is up to the caller.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void validate();

        /// <summary>
        /// The returned BSTR becomes a managed string, and the marshaler frees the native copy.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getName();

        /// <summary>
        /// DISPID 4 is separate from getName's DISPID 3, so the two strings come from two distinct
        /// server calls.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(4)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getFullName();

        /// <summary>
        /// C# names are case-sensitive, so this getType does not hide Object.GetType. Calling
        /// GetType on the reference returns the wrapper's managed type instead of invoking DISPID
        /// 5.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(5)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getType();

        /// <summary>
        /// This is distinct from isInputToComponent (19) and isInputToModel (20). Each is its own
        /// dispatch call returning a VARIANT_BOOL.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(6)]
        bool isInput();

        /// <summary>
        /// Lowercase toString is distinct from Object.ToString. Only this name invokes DISPID 7,
        /// while ToString on the reference runs the wrapper's managed method.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(7)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)]
        string toString();

        /// <summary>
        /// The text is sent as a BSTR under DISPID 8, and any parsing of it happens inside the COM
        /// object, not in managed code.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(8)]
        void fromString([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string value);

        /// <summary>
        /// This returns a string under DISPID 9, separate from toString's DISPID 7.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(9)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)]
        string toStringAbsolute();

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(10)]
        void invalidate();

        /// <summary>
        /// Both parameters are Optional VARIANTs, so C# may omit them. An omitted argument is
        /// passed as Type.Missing, which reaches COM as VT_ERROR with DISP_E_PARAMNOTFOUND. For
        /// example, directPrecedents() sends two such markers, and directPrecedents(true) sends
        /// VT_BOOL true plus one marker. The result is an IDispatch wrapper.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(11)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object directPrecedents([System.Runtime.InteropServices.Optional]
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object followSuspended,
        [System.Runtime.InteropServices.Optional]
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object reserved);

        /// <summary>
        /// This has the same optional-argument shape as directPrecedents but dispatches to DISPID
        /// 12. Omitted arguments again travel as missing-parameter markers.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(12)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object directDependents([System.Runtime.InteropServices.Optional]
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object followSuspended,
        [System.Runtime.InteropServices.Optional]
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object reserved);

        /// <summary>
        /// This method takes only one Optional VARIANT. Calling precedentLinks() with no argument
        /// sends a single missing-parameter marker, and the result arrives as an IDispatch wrapper.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(13)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object precedentLinks([System.Runtime.InteropServices.Optional]
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object reserved);

        /// <summary>
        /// This mirrors precedentLinks under DISPID 14, with the same single optional argument and
        /// IDispatch result.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(14)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object dependentLinks([System.Runtime.InteropServices.Optional]
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object reserved);

        /// <summary>
        /// This takes two optional VARIANTs like directPrecedents, but dispatches to DISPID 15. A
        /// boxed bool passed as followSuspended becomes VT_BOOL.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(15)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object precedents([System.Runtime.InteropServices.Optional]
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object followSuspended,
        [System.Runtime.InteropServices.Optional]
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object reserved);

        /// <summary>
        /// This has the same signature as precedents under DISPID 16. Omitting both arguments sends
        /// two missing-parameter markers.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(16)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object dependents([System.Runtime.InteropServices.Optional]
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object followSuspended,
        [System.Runtime.InteropServices.Optional]
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object reserved);

        /// <summary>
        /// The result comes back as a VARIANT_BOOL, and the call is independent of isInput and
        /// isInputToModel.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(19)]
        bool isInputToComponent();

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(20)]
        bool isInputToModel();

        /// <summary>
        /// Enum arguments cross as their underlying integer. The VARIANT type of value follows the
        /// runtime type of the object passed: a boxed int becomes VT_I4, a string becomes VT_BSTR
        /// and a double becomes VT_R8. archive crosses as a VARIANT_BOOL.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(21)]
        void setMetadata([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string name,
        ModelCenter.MetadataType type,
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)] object value,
        ModelCenter.MetadataAccess access, bool archive);

        /// <summary>
        /// The returned VARIANT is turned into a managed object. VT_I4 arrives as a boxed int,
        /// VT_BSTR as a string and VT_EMPTY as null, so the caller has to test or convert the
        /// result.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(23)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object getMetadata([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string name);

        /// <summary>
        /// The argument crosses as a 32-bit integer (VT_I4). C# has no implicit bool-to-int
        /// conversion, so a bool must be converted explicitly, for example flag ? 1 : 0.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1003)]
        void setInitialValue(int value);
    }

}

namespace ModelCenter
{
    /// <summary>
    /// This interface has its own GUID but the same dispatch-only setup as IBooleanVariable.
    /// Casting a wrapper to ICachePin queries for this GUID.
    /// </summary>
    [
        System.Runtime.InteropServices.ComImport(),
        System.Runtime.InteropServices.Guid("631F5771-6F41-495F-BF88-55368128C415"),
        System.Runtime.InteropServices.InterfaceType(
        System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch),
        System.Runtime.InteropServices.TypeLibType(
        System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)
    ]
    public interface ICachePin
    {

        /// <summary>
        /// The getter and setter share DISPID 1. Both directions marshal the string as a BSTR,
        /// copied into a managed string on read and out of one on write.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        string url
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(1)]
            [return: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(1)]
            [param: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// This uses the same BSTR get/put pattern as url under DISPID 2, with each access being
        /// its own Invoke call.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        string LocalPath
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(2)]
            [return: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(2)]
            [param: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Here isValid is a property, unlike the method of the same name on IBooleanVariable. C#
        /// reads it without parentheses through a property-get, and assigning it sends a
        /// property-put.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        bool isValid
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(3)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(3)]
            set;
        }

        /// <summary>
        /// The result returns as a VARIANT_BOOL converted to a C# bool.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(4)]
        bool releasePin();

        /// <summary>
        /// The message is passed as a BSTR under DISPID 5, and the method returns nothing to the
        /// caller.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(5)]
        void checkinOnFlush([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string message);
    }

}

namespace ModelCenter
{
    /// <summary>
    /// IComponent uses its own GUID. Wrappers returned by OwningComponent or ParentAssembly can be
    /// cast to it only if the COM object answers QueryInterface for this ID.
    /// </summary>
    [
        System.Runtime.InteropServices.ComImport(),
        System.Runtime.InteropServices.Guid("526AC1E1-D718-11D3-A544-00A024B5452E"),
        System.Runtime.InteropServices.InterfaceType(
        System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch),
        System.Runtime.InteropServices.TypeLibType(
        System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)
    ]
    public interface IComponent
    {

        /// <summary>
        /// The property is typed as a VARIANT, so the managed type depends on what the server
        /// returns. VT_DISPATCH arrives as a wrapper object, and a SAFEARRAY arrives as a managed
        /// array.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        object Variables
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(5)]
            [return: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.Struct)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(5)]
            [param: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.Struct)]
            set;
        }

        /// <summary>
        /// This follows the same VARIANT pattern as Variables under DISPID 6, so the caller must
        /// inspect the runtime type before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId(6)]
        object Groups
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(6)]
            [return: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.Struct)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(6)]
            [param: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.Struct)]
            set;
        }

        /// <summary>
        /// Any value the marshaler can wrap in a VARIANT can be stored here. Assigning a managed
        /// int sends VT_I4, and reading it back yields whatever VARIANT the server returns.
        /// </summary>
        [System.Runtime.InteropServices.DispId(11)]
        object userData
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(11)]
            [return: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.Struct)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(11)]
            [param: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.Struct)]
            set;
        }

        /// <summary>
        /// This is another VARIANT-typed property under DISPID 15, converted to a managed object on
        /// read.
        /// </summary>
        [System.Runtime.InteropServices.DispId(15)]
        object AssociatedFiles
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(15)]
            [return: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.Struct)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(15)]
            [param: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.Struct)]
            set;
        }

        /// <summary>
        /// The value crosses as a plain 32-bit integer, not a VARIANT, so no conversion is needed
        /// on read.
        /// </summary>
        [System.Runtime.InteropServices.DispId(18)]
        int IndexInParent
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(18)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(18)]
            set;
        }

        /// <summary>
        /// This is marshaled as IDispatch like OwningComponent on IBooleanVariable, so the caller
        /// receives a wrapper to cast or to use through dynamic.
        /// </summary>
        [System.Runtime.InteropServices.DispId(19)]
        object ParentAssembly
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(19)]
            [return: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(19)]
            [param: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            set;
        }

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getName();

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getFullName();

        /// <summary>
        /// This takes no arguments and returns nothing. The call returns only when the COM object's
        /// Invoke returns.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(3)]
        void run();

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(4)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getSource();

        /// <summary>
        /// The method name is passed as a BSTR data argument. The client always dispatches to
        /// DISPID 7, whatever string is given.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(7)]
        void invokeMethod([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string method);

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(8)]
        void invalidate();

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(9)]
        void reconnect();

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(10)]
        void downloadValues();

        /// <summary>
        /// The returned IDispatch wrapper can be cast to IBooleanVariable, and that cast queries
        /// for its GUID. It throws InvalidCastException if the object lacks that interface, while
        /// "as" returns null.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(12)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object getVariable([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string name);

        /// <summary>
        /// X and Y come from two separate calls (DISPIDs 13 and 14), so reading a position takes
        /// two round trips.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(13)]
        int getPositionX();

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(14)]
        int getPositionY();

        /// <summary>
        /// The new name is sent as a BSTR under DISPID 16.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(16)]
        void rename([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string name);

        /// <summary>
        /// Like getType on IBooleanVariable, this does not hide Object.GetType because of the
        /// differing case.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(17)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getType();

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(20)]
        void show();

        /// <summary>
        /// The signature matches IBooleanVariable.setMetadata. DispIds are per interface, so each
        /// interface's number must match its own server member.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(21)]
        void setMetadata([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string name,
        ModelCenter.MetadataType type,
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)] object value,
        ModelCenter.MetadataAccess access, bool archive);

        /// <summary>
        /// This returns a VARIANT as IBooleanVariable.getMetadata does, but on this interface it
        /// uses DISPID 22, not 23.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(22)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object getMetadata([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string name);
    }

}

namespace ModelCenter
{
    /// <summary>
    /// This is the collection interface, with its own GUID and the same IDispatch-only calling
    /// path.
    /// </summary>
    [
        System.Runtime.InteropServices.ComImport(),
        System.Runtime.InteropServices.Guid("712469FD-A1E9-4450-BE93-457ED13A91F1"),
        System.Runtime.InteropServices.InterfaceType(
        System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch),
        System.Runtime.InteropServices.TypeLibType(
        System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)
    ]
    public interface IComponents
    {

        /// <summary>
        /// Count is typed as a VARIANT, not an int, so callers convert it. For example,
        /// Convert.ToInt32 turns a boxed 3 into 3.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        object Count
        {
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(1)]
            [return: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.Struct)]
            get;
            [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispId(1)]
            [param: System.Runtime.InteropServices.MarshalAs(
            System.Runtime.InteropServices.UnmanagedType.Struct)]
            set;
        }

        /// <summary>
        /// Item is a method, not a C# indexer, so components[0] does not compile and callers write
        /// components.Item(0). The id argument crosses as a VARIANT: an int becomes VT_I4 and a
        /// string becomes VT_BSTR.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        [return: System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)]
        object Item([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.Struct)] object id);
    }

} 
