/*
 * Declares a late-bound COM dispatch interface for a scripted component: managed code can set its
 * language, timeout and source from a string or a file, add, remove or look up variables, run it,
 * and read its name, position and parent assembly. As in IReferenceVariable, every call goes
 * through IDispatch::Invoke by DispId, so those numbers must match the server's and the runtime
 * provides the implementation. Collections and user data cross as VARIANTs, while the parent
 * assembly and returned variables cross as IDispatch pointers.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid names the server's IID; casting a server object to this interface fails with
    /// InvalidCastException unless the object reports this exact IID.
    /// </summary>
    [ComImport]
    [Guid("126C0864-810E-535A-B648-F6F08C548BC3")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IScriptComponent
    {
        /// <summary>
        /// Variables and Groups come back as VARIANTs rather than as typed interfaces, so callers
        /// must check the runtime type before iterating or casting.
        /// </summary>
        [DispId(5)]
        object Variables { [MethodImpl(MethodImplOptions.InternalCall), DispId(5)][return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(5)][param: MarshalAs(UnmanagedType.Struct)] set; }
        
        [DispId(6)]
        object Groups { [MethodImpl(MethodImplOptions.InternalCall), DispId(6)][return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(6)][param: MarshalAs(UnmanagedType.Struct)] set; }
        
        /// <summary>
        /// userData accepts any VARIANT-compatible value, and an empty VARIANT reads back as null.
        /// </summary>
        [DispId(11)]
        object userData { [MethodImpl(MethodImplOptions.InternalCall), DispId(11)][return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(11)][param: MarshalAs(UnmanagedType.Struct)] set; }
        
        [DispId(15)]
        object AssociatedFiles { [MethodImpl(MethodImplOptions.InternalCall), DispId(15)][return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(15)][param: MarshalAs(UnmanagedType.Struct)] set; }
        
        /// <summary>
        /// IndexInParent crosses as a 32-bit integer.
        /// </summary>
        [DispId(18)]
        int IndexInParent { [DispId(18), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(18), MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        /// <summary>
        /// The parent is passed as an IDispatch pointer, so it can only be used late-bound or
        /// through a cast to an imported interface it supports.
        /// </summary>
        [DispId(19)]
        object ParentAssembly { [MethodImpl(MethodImplOptions.InternalCall), DispId(19)][return: MarshalAs(UnmanagedType.IDispatch)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(19)][param: MarshalAs(UnmanagedType.IDispatch)] set; }
        
        [DispId(1001)]
        string language { [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)][return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1001)][param: MarshalAs(UnmanagedType.BStr)] set; }
        
        [DispId(1002)]
        double timeout { [DispId(1002), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1002), MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispId(1003)]
        bool forwardSchedule { [DispId(1003), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1003), MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispId(1004)]
        bool prevalidate { [DispId(1004), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1004), MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getName();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getFullName();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        void run();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getSource();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(7)]
        void invokeMethod([MarshalAs(UnmanagedType.BStr)] string method);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(8)]
        void invalidate();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(9)]
        void reconnect();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(10)]
        void downloadValues();
        
        /// <summary>
        /// Returns a bare IDispatch; typed access needs a cast to an imported interface such as
        /// IReferenceVariable, and that cast throws InvalidCastException if the object does not
        /// report that interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(12)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getVariable([MarshalAs(UnmanagedType.BStr)] string name);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(13)]
        int getPositionX();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(14)]
        int getPositionY();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(16)]
        void rename([MarshalAs(UnmanagedType.BStr)] string name);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(17)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getType();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(20)]
        void show();
        
        /// <summary>
        /// The script text is handed to the server as one BSTR; setSourceFromFile passes a path
        /// string in the same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1010)]
        void setSourceFromString([MarshalAs(UnmanagedType.BStr)] string script);
        
        [DispId(1011), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setSourceFromFile([MarshalAs(UnmanagedType.BStr)] string file);
        
        /// <summary>
        /// All three arguments are plain strings, and the new variable comes back as a bare
        /// IDispatch object.
        /// </summary>
        [DispId(1012), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object addVariable([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string type, [MarshalAs(UnmanagedType.BStr)] string state);
        
        [DispId(1013), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void removeVariable([MarshalAs(UnmanagedType.BStr)] string name);
        
        /// <summary>
        /// The two arguments are marshaled differently: inputs may be any VARIANT-compatible value,
        /// while outputs must be a single string.
        /// </summary>
        [DispId(1014), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setVariables([MarshalAs(UnmanagedType.Struct)] object inputs, [MarshalAs(UnmanagedType.BStr)] string outputs);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1015)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getSourceScript();
    }
}
