/*
 * Declares a COM Automation interface that .NET code uses to drive an object implemented by an
 * external COM server; the interface itself holds no logic. A runtime-callable wrapper cast to
 * this interface sends every property access and method call through IDispatch::Invoke, keyed by
 * the DispId attribute on each member. Values typed as object travel as VARIANTs, strings as
 * BSTRs, and returned objects as IDispatch pointers. Because dispatch is by DispId rather than
 * vtable slot, the declaration order of members does not affect binding.
 */
namespace ModelCenter {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The Guid is the interface IID; with ComImport the runtime supplies no implementation, so a
    /// cast to this interface succeeds only when the server answers QueryInterface for this exact
    /// IID.
    /// </summary>
    [Guid("0D132C36-CA70-11D5-A008-0010A4C22C0F")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComImport()]
    public interface IAssembly {
        
        /// <summary>
        /// Both accessors repeat the property's DispId so get and set reach the same dispatch
        /// member; the Struct marshaling means the value crosses as a VARIANT, so callers must
        /// type-check or cast what comes back.
        /// </summary>
        [DispId(1)]
        object Variables {
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }
        
        [DispId(2)]
        object Groups {
            [DispId(2)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [DispId(2)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }
        
        [DispId(3)]
        object Assemblies {
            [DispId(3)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [DispId(3)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }
        
        [DispId(4)]
        object Components {
            [DispId(4)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [DispId(4)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }
        
        /// <summary>
        /// Plain int members carry no MarshalAs and cross as 32-bit integers inside the VARIANT
        /// argument list.
        /// </summary>
        [DispId(9)]
        int iconID {
            [DispId(9)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(9)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }
        
        [DispId(15)]
        int IndexInParent {
            [DispId(15)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(15)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Marshaled as IDispatch, so the getter yields a COM object wrapper and the setter needs a
        /// value that can be exposed through IDispatch.
        /// </summary>
        [DispId(16)]
        object ParentAssembly {
            [DispId(16)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
            [DispId(16)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: MarshalAs(UnmanagedType.IDispatch)]
            set;
        }
        
        /// <summary>
        /// BStr marshaling converts between .NET strings and COM BSTRs in both directions.
        /// </summary>
        [DispId(17)]
        string AssemblyType {
            [DispId(17)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(17)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        
        [DispId(18)]
        object userData {
            [DispId(18)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [DispId(18)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }
        
        /// <summary>
        /// Methods are numbered from 5 upward, interleaved with the property DispIds, so each
        /// number must stay unique across the whole interface.
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getName();
        
        [DispId(6)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFullName();
        
        /// <summary>
        /// The Optional parameter may be left out by a C# caller, in which case a missing-argument
        /// VARIANT is sent in its place.
        /// </summary>
        [DispId(7)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object addAssembly(
                    [MarshalAs(UnmanagedType.BStr)] string name, 
                    [Optional] [MarshalAs(UnmanagedType.Struct)] object AssemblyType);
        
        [DispId(8)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object addVariable(
                    [MarshalAs(UnmanagedType.BStr)] string name, 
                    [MarshalAs(UnmanagedType.BStr)] string type);
        
        /// <summary>
        /// Both position getters take no arguments and return bare integers.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int getPositionX();
        
        [DispId(11)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int getPositionY();
        
        [DispId(12)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void rename(
                    [MarshalAs(UnmanagedType.BStr)] string name);
        
        [DispId(13)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void deleteVariable(
                    [MarshalAs(UnmanagedType.BStr)] string name);
        
        /// <summary>
        /// The two position arguments are boxed into VARIANTs, so the interface itself places no
        /// numeric type on them; the last argument is optional, as in addAssembly.
        /// </summary>
        [DispId(14)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object addAssembly2(
                    [MarshalAs(UnmanagedType.BStr)] string name, 
                    [MarshalAs(UnmanagedType.Struct)] object xPos, 
                    [MarshalAs(UnmanagedType.Struct)] object yPos, 
                    [Optional] [MarshalAs(UnmanagedType.Struct)] object AssemblyType);
        
        /// <summary>
        /// Enum parameters without MarshalAs are passed as their underlying integer values.
        /// </summary>
        [DispId(19)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void convertToSubmodel(
                    [MarshalAs(UnmanagedType.BStr)] string fileName, 
                    VersionStatus VersionStatus, 
                    [MarshalAs(UnmanagedType.BStr)] string checkinMessage);
        
        /// <summary>
        /// The bool parameter has no explicit MarshalAs, so under default COM interop rules it
        /// crosses as a VARIANT_BOOL.
        /// </summary>
        [DispId(20)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setMetadata(
                    [MarshalAs(UnmanagedType.BStr)] string name, 
                    MetadataType type, 
                    [MarshalAs(UnmanagedType.Struct)] object value, 
                    MetadataAccess access, 
                    bool archive);
        
        /// <summary>
        /// The result comes back as a VARIANT unwrapped to object, so its runtime type has to be
        /// checked before use.
        /// </summary>
        [DispId(21)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getMetadata(
                    [MarshalAs(UnmanagedType.BStr)] string name);
    }
}
