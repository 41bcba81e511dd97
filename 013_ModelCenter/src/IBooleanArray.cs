/*
 * Declares a COM interface that managed code reaches only through IDispatch late binding, so each
 * call is resolved at run time by its DispId rather than by a vtable slot. Strings cross the
 * boundary as BSTRs, object results come back as IDispatch pointers wrapped by the runtime, and
 * optional indices or flags travel as VARIANTs. The element accessors and setDimensions share one
 * index list, d1 to d10, with d1 required and the other nine optional. No member has a managed
 * body; the runtime forwards every call to the COM object.
 */
namespace ModelCenter
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// ComImport with InterfaceIsIDispatch means the runtime builds no vtable calls for these
    /// members. Each call becomes IDispatch::Invoke with the member's DispId, and the Guid is the
    /// interface id the runtime uses when a COM object is cast to this type.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.GuidAttribute("6CBF1A4F-679A-11D3-A518-00A024B5452E")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.ComImport()]
    public interface IBooleanArray
    {
        
        /// <summary>
        /// A getter and its setter share one DispId, here 17, because IDispatch tells a read from a
        /// write by the invoke flag rather than by number. Giving the two accessors different ids
        /// would send the write to a different member.
        /// </summary>
        [DispId(17)]
        bool hasChanged
        {
            // InternalCall marks an accessor with no managed body; the runtime supplies the call
            // into the COM object.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(17)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(17)]
            set;
        }

        /// <summary>
        /// hide follows the same pattern as hasChanged, with DispId 18 on both accessors; the flag
        /// is marshaled as a boolean in both directions.
        /// </summary>
        [DispId(18)]
        bool hide
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(18)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(18)]
            set;
        }

        /// <summary>
        /// OwningComponent is marshaled as a raw IDispatch pointer both ways. The getter yields a
        /// runtime callable wrapper typed as object, which callers must cast or bind late. The
        /// setter needs an object that can be exposed as IDispatch.
        /// </summary>
        [DispId(22)]
        object OwningComponent
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(22)]
            [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(22)]
            [param: MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            set;
        }
        
        /// <summary>
        /// Neither size nor numDimensions is stored on the managed side, so each read or write is a
        /// separate dispatch call. Reading size in a loop condition therefore crosses the COM
        /// boundary once per iteration.
        /// </summary>
        [DispId(1001)]
        int size
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1001)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1001)]
            set;
        }

        [DispId(1006)]
        int numDimensions
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1006)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1006)]
            set;
        }

        /// <summary>
        /// description uses DispId 2002, which sits between the element accessors' 2001 and
        /// getValue's 2003. The string is marshaled as a BSTR, so a null managed string is sent as
        /// a null BSTR.
        /// </summary>
        [DispId(2002)]
        string description
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(2002)]
            [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(2002)]
            [param: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// isValid takes no arguments, and the runtime converts its dispatch result back to a
        /// managed bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        bool isValid();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void validate();
        
        /// <summary>
        /// getName, getFullName and getType each return a fresh BSTR that the runtime converts to a
        /// managed string and frees.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getName();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getFullName();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getType();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        bool isInput();
        
        /// <summary>
        /// toString differs in case from Object.ToString, so calling ToString() on the wrapper
        /// never reaches this COM member; callers must use the lowercase name.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string toString();
        
        /// <summary>
        /// fromString takes the whole value as one BSTR. fromStringEx, at DispId 1003, takes a
        /// string plus a single int index.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        void fromString([MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string value);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string toStringAbsolute();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        void invalidate();
        
        /// <summary>
        /// directPrecedents, directDependents, precedents and dependents take followSuspended and
        /// reserved as optional VARIANTs. A C# caller that omits them sends Type.Missing, which
        /// arrives as an absent argument. Each result is an IDispatch object typed as object.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object directPrecedents([Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object followSuspended, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object directDependents([Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object followSuspended, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        
        /// <summary>
        /// precedentLinks and dependentLinks take only the optional reserved VARIANT; both return
        /// IDispatch objects typed as object.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object precedentLinks([Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object dependentLinks([Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object precedents([Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object followSuspended, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object dependents([Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object followSuspended, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        bool isInputToComponent();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        bool isInputToModel();
        
        /// <summary>
        /// setMetadata passes value as a VARIANT, so it accepts any managed value the marshaler can
        /// wrap that way. The name goes as a BSTR, and the two enum parameters go by their
        /// underlying integer values.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        void setMetadata([MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string name, ModelCenter.MetadataType type, [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object value, ModelCenter.MetadataAccess access, bool archive);
        
        /// <summary>
        /// getMetadata returns a VARIANT that the runtime converts to a managed object. Callers
        /// must cast the result to the type they expect, and the cast fails if the stored kind
        /// differs.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(23)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object getMetadata([MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string name);
        
        /// <summary>
        /// toStringEx, fromStringEx and toStringAbsoluteEx address an element by one int index
        /// instead of the d1 to d10 list used by get_value and getValue.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1002)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string toStringEx(int index);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1003)]
        void fromStringEx([MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string value, int index);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1004)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string toStringAbsoluteEx(int index);
        
        /// <summary>
        /// getLength and setLength take the dimension as an optional VARIANT, so omitting dim from
        /// C# sends Type.Missing.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1007)]
        int getLength([Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object dim);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1008)]
        void setLength(int length, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object dim);
        
        /// <summary>
        /// setDimensions requires d1 as an int but takes d2 to d10 as optional VARIANTs. For
        /// example, setDimensions(3, 4) passes 3 in d1, a boxed 4 in d2 and Type.Missing in d3 to
        /// d10.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1009)]
        void setDimensions(int d1, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d2, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d3, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d4, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d5, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d6, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d7, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d8, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d9, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d10);
        
        /// <summary>
        /// get_value and set_value share DispId 2001 and carry SpecialName, which matches the get
        /// and put halves of an indexed COM property called value. C# does not surface that
        /// property, so callers invoke these two methods directly.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2001)]
        [SpecialName()]
        bool get_value([MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d1, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d2, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d3, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d4, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d5, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d6, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d7, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d8, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d9, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d10);
        
        /// <summary>
        /// The assigned value comes last, in p10, after all ten index slots, which is the COM order
        /// for a property put. p10 follows nine optional parameters, so a C# caller reaches it with
        /// a named argument, such as set_value(0, p10: 1), or by passing Type.Missing for d2 to
        /// d10.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2001)]
        [SpecialName()]
        void set_value([MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d1, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d2, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d3, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d4, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d5, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d6, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d7, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d8, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d9, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d10, int p10);
        
        /// <summary>
        /// getValue, at DispId 2003, takes the same d1 to d10 list as get_value but is an ordinary
        /// method, not half of an indexed property.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2003)]
        bool getValue([MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d1, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d2, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d3, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d4, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d5, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d6, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d7, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d8, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d9, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d10);
        
        /// <summary>
        /// setValue puts the int value first and the indices after it, the opposite of set_value's
        /// order, so a call shape cannot be moved from one setter to the other unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2004)]
        void setValue(int value, [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d1, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d2, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d3, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d4, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d5, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d6, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d7, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d8, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d9, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d10);
        
        /// <summary>
        /// getArray returns the whole array as a VARIANT converted to a managed object; when the
        /// VARIANT holds a SAFEARRAY, the runtime produces a System.Array. setArray sends a single
        /// managed object marshaled as a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2005)]
        [return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object getArray();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2006)]
        void setArray([MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object array);
        
        /// <summary>
        /// getValueAbsolute takes the same d1 to d10 list as getValue, with d1 required and the
        /// rest optional, and returns a managed bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2007)]
        bool getValueAbsolute([MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d1, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d2, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d3, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d4, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d5, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d6, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d7, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d8, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d9, [Optional()] [MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object d10);
    }
}
