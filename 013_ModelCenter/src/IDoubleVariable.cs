/*
 * Declares two COM interfaces that let .NET code drive objects living in an external COM server
 * through late-bound IDispatch calls. Neither interface has an implementation here: ComImport
 * tells the runtime that the members are supplied by the COM object, and each call becomes an
 * IDispatch invoke keyed by its DispId. Code gets an object from the server and casts it to
 * IDoubleVariable or IFeature, which makes the runtime ask that object for the interface's GUID.
 * After that it reads or writes properties and calls methods. Strings cross as BSTRs, and
 * object-typed parameters and results cross as VARIANTs or IDispatch pointers, so every value must
 * convert to one of those COM types.
 */
namespace ModelCenter {
    /// <summary>
    /// The GUID is the interface identifier the runtime requests when code casts a COM object to
    /// this type. It and the IDispatch interface kind must match what the server exposes, because a
    /// mismatch makes the cast throw an InvalidCastException before any member can be called.
    /// </summary>
    [System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.Guid("985910E7-C34D-11D2-A4E8-00A024B5452E")]
    public interface IDoubleVariable {
        /// <summary>
        /// The interface is dispatch-only, so the order of members in this declaration has no
        /// meaning and only the DispId reaches the server. Reordering members is harmless, but
        /// changing a number sends the call to another member or makes it fail.
        /// </summary>
        [System.Runtime.InteropServices.DispId(17)]
        bool hasChanged { 
            // The getter and the setter share one DispId. IDispatch tells them apart by whether
            // the invoke is a property get or a property put, so both accessors must carry the
            // same number as the property itself.
            [System.Runtime.InteropServices.DispId(17), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]get;
            [System.Runtime.InteropServices.DispId(17), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]set; }
        [System.Runtime.InteropServices.DispId(18)]
        bool hide { 
            [System.Runtime.InteropServices.DispId(18), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]get;
            [System.Runtime.InteropServices.DispId(18), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]set; }
        /// <summary>
        /// OwningComponent travels as a raw IDispatch pointer, so the getter returns a
        /// runtime-callable wrapper typed only as object. To use it, cast it to another ComImport
        /// interface or call it through dynamic. The setter likewise needs an object that the
        /// marshaller can hand over as IDispatch.
        /// </summary>
        [System.Runtime.InteropServices.DispId(22)]
        object OwningComponent { [System.Runtime.InteropServices.DispId(22), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]get;
            [System.Runtime.InteropServices.DispId(22), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]set; }
        /// <summary>
        /// value and valueAbsolute are separate dispatch members, 1001 and 1017, with the same
        /// double type. The interface states no rule linking them, so any relation between the two
        /// is defined only by the COM object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1001)]
        double value { 
            [System.Runtime.InteropServices.DispId(1001), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]get;
            [System.Runtime.InteropServices.DispId(1001), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]set; }
        [System.Runtime.InteropServices.DispId(1017)]
        double valueAbsolute { 
            [System.Runtime.InteropServices.DispId(1017), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]get;
            [System.Runtime.InteropServices.DispId(1017), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]set; }
        /// <summary>
        /// The bounds are plain double properties, and their getters always yield some number.
        /// Whether a bound is actually present is reported separately by hasLowerBound and
        /// hasUpperBound, so a caller that needs to know asks those methods rather than inspecting
        /// the double.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1002)]
        double lowerBound { 
            [System.Runtime.InteropServices.DispId(1002), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]get;
            [System.Runtime.InteropServices.DispId(1002), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]set; }
        [System.Runtime.InteropServices.DispId(1003)]
        double upperBound { 
            [System.Runtime.InteropServices.DispId(1003), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]get;
            [System.Runtime.InteropServices.DispId(1003), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]set; }
        /// <summary>
        /// units, description, enumValues, enumAliases and format are marshalled as BSTRs in both
        /// directions. Each read produces a new .NET string from the server's BSTR, so changing
        /// that string locally does nothing to the COM object until it is assigned back through the
        /// setter.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1004)]
        string units { 
            [System.Runtime.InteropServices.DispId(1004), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]get;
            [System.Runtime.InteropServices.DispId(1004), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]set; }
        [System.Runtime.InteropServices.DispId(1005)]
        string description { 
            [System.Runtime.InteropServices.DispId(1005), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]get;
            [System.Runtime.InteropServices.DispId(1005), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]set; }
        /// <summary>
        /// enumValues and enumAliases are each exchanged as a single BSTR, not as an array, so the
        /// interface itself imposes no structure on their contents.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1006)]
        string enumValues { 
            [System.Runtime.InteropServices.DispId(1006), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]get;
            [System.Runtime.InteropServices.DispId(1006), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]set; }
        [System.Runtime.InteropServices.DispId(1007)]
        string enumAliases { 
            [System.Runtime.InteropServices.DispId(1007), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]get;
            [System.Runtime.InteropServices.DispId(1007), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]set; }
        [System.Runtime.InteropServices.DispId(1011)]
        string format { 
            [System.Runtime.InteropServices.DispId(1011), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]get;
            [System.Runtime.InteropServices.DispId(1011), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]set; }
        /// <summary>
        /// The interface holds no state of its own. isValid, validate and invalidate each go
        /// straight to the COM object, so the object alone decides what validity means and when it
        /// changes.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        bool isValid();
        [System.Runtime.InteropServices.DispId(2), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        void validate();
        /// <summary>
        /// getName, getFullName and getType each make a separate cross-process or cross-apartment
        /// dispatch call that returns a fresh string. Repeated calls inside a loop each pay that
        /// round trip.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getName();
        [System.Runtime.InteropServices.DispId(4), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getFullName();
        [System.Runtime.InteropServices.DispId(5), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getType();
        [System.Runtime.InteropServices.DispId(6), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        bool isInput();
        [System.Runtime.InteropServices.DispId(7), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string toString();
        /// <summary>
        /// The parameter named value is only a local name. It is unrelated to the value property at
        /// DispId 1001; this method is reached through DispId 8.
        /// </summary>
        [System.Runtime.InteropServices.DispId(8), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        void fromString([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string value);
        [System.Runtime.InteropServices.DispId(9), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string toStringAbsolute();
        [System.Runtime.InteropServices.DispId(10), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        void invalidate();
        /// <summary>
        /// followSuspended and reserved are marked Optional and typed object, so C# callers may
        /// leave them out. The compiler then passes Type.Missing, which COM receives as a missing
        /// argument rather than as null or an empty VARIANT. The result is an IDispatch pointer
        /// wrapped as object, which must be cast or called through dynamic, as with
        /// OwningComponent.
        /// </summary>
        [System.Runtime.InteropServices.DispId(11), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object directPrecedents([System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object followSuspended, [System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        [System.Runtime.InteropServices.DispId(12), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object directDependents([System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object followSuspended, [System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        /// <summary>
        /// precedentLinks and dependentLinks take only the optional reserved argument, with no
        /// followSuspended. Callers should not pass a flag positionally here expecting it to mean
        /// followSuspended, because it would land in reserved.
        /// </summary>
        [System.Runtime.InteropServices.DispId(13), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object precedentLinks([System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        [System.Runtime.InteropServices.DispId(14), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object dependentLinks([System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        /// <summary>
        /// precedents and dependents have the same signatures as directPrecedents and
        /// directDependents but use their own DispIds, 15 and 16. Swapping a call between the two
        /// pairs therefore compiles cleanly yet invokes a different server member.
        /// </summary>
        [System.Runtime.InteropServices.DispId(15), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object precedents([System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object followSuspended, [System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        [System.Runtime.InteropServices.DispId(16), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object dependents([System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object followSuspended, [System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object reserved);
        /// <summary>
        /// isInput, isInputToComponent and isInputToModel are three independent queries with
        /// separate DispIds. Nothing in the interface derives one result from another.
        /// </summary>
        [System.Runtime.InteropServices.DispId(19), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        bool isInputToComponent();
        [System.Runtime.InteropServices.DispId(20), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        bool isInputToModel();
        /// <summary>
        /// name crosses as a BSTR and value as a VARIANT, so value must be something the interop
        /// marshaller can place in a VARIANT, such as a number, string or bool. The two enum
        /// arguments pass as their integer values. Unlike the traversal methods, every argument
        /// here is required.
        /// </summary>
        [System.Runtime.InteropServices.DispId(21), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        void setMetadata([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string name, ModelCenter.MetadataType type, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object value, ModelCenter.MetadataAccess access, bool archive);
        /// <summary>
        /// The VARIANT the server returns is converted back into a .NET object, for example a boxed
        /// double or a string. The caller must cast it to the type it expects, because the
        /// interface offers no typed overload.
        /// </summary>
        [System.Runtime.InteropServices.DispId(23), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object getMetadata([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string name);
        /// <summary>
        /// setInitialValue uses DispId 1008, so it reaches a different server member than assigning
        /// the value property at 1001, even though both take a double.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1008), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        void setInitialValue(double value);
        /// <summary>
        /// These two bool queries are the only way the interface reports whether a bound exists.
        /// Call them before relying on lowerBound or upperBound.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1009), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        bool hasLowerBound();
        [System.Runtime.InteropServices.DispId(1010), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        bool hasUpperBound();
        /// <summary>
        /// The formatted-string members at 1012 to 1014 are distinct from toString, fromString and
        /// toStringAbsolute at 7 to 9. The interface itself does not tie them to the format
        /// property; any link between them is applied inside the COM object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1012), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string toFormattedString();
        [System.Runtime.InteropServices.DispId(1013), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        void fromFormattedString([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string value);
        [System.Runtime.InteropServices.DispId(1014), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string toFormattedStringAbsolute();
        /// <summary>
        /// clearUpperBound and clearLowerBound take no arguments. After either one, the matching
        /// has-bound query is the place to check the state, not the bound's double property.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1015), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        void clearUpperBound();
        [System.Runtime.InteropServices.DispId(1016), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        void clearLowerBound();
    }
    
    /// <summary>
    /// IFeature is a separate dispatch interface with its own IID. An object reached as
    /// IDoubleVariable does not thereby support it: casting to IFeature triggers a fresh
    /// QueryInterface, which throws if the COM object lacks this interface.
    /// </summary>
    [System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable), System.Runtime.InteropServices.Guid("22D5CD66-AF6F-48F7-AC03-80095DE85C94")]
    public interface IFeature {
        /// <summary>
        /// checkin takes no arguments and returns nothing. Its DispId 1 belongs to IFeature alone
        /// and is unrelated to isValid's DispId 1 in IDoubleVariable, since DispIds only need to be
        /// unique within one dispatch interface.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        void checkin();
    }
}
