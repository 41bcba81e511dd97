#pragma warning disable 1591

namespace ModelCenter
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    /// <summary>
    /// The IIfComponent Interface.
    /// </summary>
    [Guid("897C0864-810E-444A-B648-F6F08C639BC3")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface IIfComponent
    {
        /// <summary>
        /// Marshalled as a VARIANT, so the getter returns whatever value the COM side stores and
        /// callers must cast it. Get and set share DispId 5 and are told apart by the invoke flag.
        /// </summary>
        [DispId(5)]
        object Variables { [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Struct)]
        get; [MethodImpl(MethodImplOptions.InternalCall)]
        [param: MarshalAs(UnmanagedType.Struct)]
        [DispId(5)]
        set; }
        
        /// <summary>
        /// Uses the same VARIANT pattern as Variables, under DispId 6.
        /// </summary>
        [DispId(6)]
        object Groups { [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.Struct)]
        get; [MethodImpl(MethodImplOptions.InternalCall)]
        [param: MarshalAs(UnmanagedType.Struct)]
        [DispId(6)]
        set; }
        
        /// <summary>
        /// Also a VARIANT, so it can hold any value that converts to a VARIANT.
        /// </summary>
        [DispId(11)]
        object userData { [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.Struct)]
        get; [MethodImpl(MethodImplOptions.InternalCall)]
        [param: MarshalAs(UnmanagedType.Struct)]
        [DispId(11)]
        set; }
        
        [DispId(15)]
        object AssociatedFiles { [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        [return: MarshalAs(UnmanagedType.Struct)]
        get; [MethodImpl(MethodImplOptions.InternalCall)]
        [param: MarshalAs(UnmanagedType.Struct)]
        [DispId(15)]
        set; }
        
        /// <summary>
        /// The managed side does no range check, so any int is passed through to the COM object.
        /// </summary>
        [DispId(18)]
        int IndexInParent { [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(18)]
        get; [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(18)]
        set; }
        
        /// <summary>
        /// Unlike the VARIANT properties, this one is marshalled as a raw IDispatch pointer. Any
        /// value assigned to it must be a COM-visible object.
        /// </summary>
        [DispId(19)]
        object ParentAssembly { [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(19)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        get; [MethodImpl(MethodImplOptions.InternalCall)]
        [param: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(19)]
        set; }
        
        /// <summary>
        /// DispIds from 1001 form a separate block that this property shares with the branch
        /// members below.
        /// </summary>
        [DispId(1001)]
        bool exclusive { [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1001)]
        get; [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1001)]
        set; }
        
        [DispId(1002)]
        bool runLastBranchByDefault { [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1002)]
        get; [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1002)]
        set; }
        
        /// <summary>
        /// The returned BSTR is converted to a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1)]
        string getName();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(2)]
        string getFullName();
        
        /// <summary>
        /// Takes no arguments and returns nothing, so any outcome has to be read back through other
        /// members.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        void run();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(4)]
        string getSource();
        
        /// <summary>
        /// The method name is passed to the COM object as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        void invokeMethod([MarshalAs(UnmanagedType.BStr)] string method);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        void invalidate();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        void reconnect();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        void downloadValues();
        
        /// <summary>
        /// The result comes back as an IDispatch reference typed as object, so callers cast it or
        /// call it late-bound.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(12)]
        object getVariable([MarshalAs(UnmanagedType.BStr)] string name);
        
        /// <summary>
        /// Use together with getPositionY to get both coordinates.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        int getPositionX();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        int getPositionY();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        void rename([MarshalAs(UnmanagedType.BStr)] string name);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(17)]
        string getType();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        void show();
        
        /// <summary>
        /// The count returned here sets the range for the index arguments below. The managed side
        /// does not check those indexes; only the COM object decides whether one is valid.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1003)]
        int getNumBranches();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1004)]
        string getBranchCondition(int index);
        
        /// <summary>
        /// Writes the string given by the caller at the same index that getBranchCondition reads.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1005)]
        void setBranchCondition(int index, [MarshalAs(UnmanagedType.BStr)] string condition);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1006)]
        string getBranchName(int index);
        
        /// <summary>
        /// Uses the same index rule as getBranchName and setBranchCondition.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1007)]
        void renameBranch(
                    int index, 
                    [MarshalAs(UnmanagedType.BStr)] string name);
    }
}
#pragma warning restore 1591
