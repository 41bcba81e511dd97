/*
 * Declares the managed view of a COM automation object that collects design-point runs and reports
 * on them through late-bound dispatch calls. No member has a managed body. ComImport with
 * InternalCall makes the runtime forward each call to the COM object, found through the interface
 * Guid and invoked by DispId. Strings travel as BSTRs, and object parameters marked Struct travel
 * as VARIANTs. Returns marked IDispatch come back as late-bound COM object wrappers. No call order
 * is enforced here, so any sequencing rules belong to the server.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid must equal the interface identifier in the server's type library.
    /// InterfaceIsIDispatch routes calls through IDispatch::Invoke rather than a vtable, so each
    /// DispId, not member order, decides which server member runs.
    /// </summary>
    [Guid("1539CF41-7B1A-11D3-A526-00A024B5452E")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IDataCollector
    {
        /// <summary>
        /// DispId 30 sits on the property and on both accessors, so get and set reach the same
        /// dispatch member. The type is int, not bool, so callers read and write integers.
        /// </summary>
        [DispId(30)]
        int isVisible { [MethodImpl(MethodImplOptions.InternalCall), DispId(30)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(30)] set; }
        /// <summary>
        /// DispIds mix decimal and hex literals in one sequence: 0x10 is 16 and 0x1d is 29.
        /// Renumbering one would silently call a different server member.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void storeCurrentDesignPoint();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        void enableGraphTab(int flag);
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void show();
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void addCustom([MarshalAs(UnmanagedType.BStr)] string variable, [MarshalAs(UnmanagedType.BStr)] string label);
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void selectX([MarshalAs(UnmanagedType.BStr)] string name);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        void selectY([MarshalAs(UnmanagedType.BStr)] string name);
        /// <summary>
        /// The count is passed to the server as is, since this declaration checks no range, zero or
        /// negative values included.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setNumExpectedRuns(int numRuns);
        [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void startRuns();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(9)]
        void endRuns();
        [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int getNumFailedRuns();
        [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int getErrorID(int run);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getErrorMessage(int run);
        [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int getNumRuns();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(14)]
        int getNumVariables();
        /// <summary>
        /// The index and the result are both VARIANTs, so the returned object may hold any type a
        /// VARIANT can carry and callers must check or convert it.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(15)]
        object getValue([MarshalAs(UnmanagedType.Struct)] object index, int run);
        /// <summary>
        /// The description arrives as an IDispatch-backed object, so its members are reachable only
        /// late-bound, for example through dynamic.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(0x10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object getVariableDescription([MarshalAs(UnmanagedType.Struct)] object index);
        [DispId(0x11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int isValid([MarshalAs(UnmanagedType.Struct)] object index, int run);
        [DispId(0x12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void save([MarshalAs(UnmanagedType.BStr)] string fileName, [MarshalAs(UnmanagedType.BStr)] string displayName, [MarshalAs(UnmanagedType.BStr)] string description, [MarshalAs(UnmanagedType.BStr)] string author, int saveModel);
        [DispId(0x13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void exportToCSV([MarshalAs(UnmanagedType.BStr)] string fileName);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(20), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string toString();
        [DispId(0x15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void fromString([MarshalAs(UnmanagedType.BStr)] string str);
        [DispId(0x16), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void enableCarpetPlotTab([MarshalAs(UnmanagedType.BStr)] string var1, [MarshalAs(UnmanagedType.BStr)] string var2, [MarshalAs(UnmanagedType.BStr)] string plotVar);
        /// <summary>
        /// Custom design points are IDispatch objects, and newCustomDesignPoint's return type
        /// matches what this method and setCustomRun accept.
        /// </summary>
        [DispId(0x17), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void storeCustomDesignPoint([MarshalAs(UnmanagedType.IDispatch)] object customDesignPoint);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x18)]
        void createEmptyRuns(int numEmptyRuns);
        [DispId(0x19), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setCustomRun(int index, [MarshalAs(UnmanagedType.IDispatch)] object customDesignPoint);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x1a)]
        object newCustomDesignPoint();
        [DispId(0x1b), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void enableMainEffectsTab();
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x1c)]
        object getDataExplorer();
        [DispId(0x1d), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void hide();
    }
}
