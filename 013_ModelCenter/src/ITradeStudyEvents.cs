/*
 * Declares a two-method dispatch interface for tool-run start and end calls, together with
 * matching parameterless delegate types. The delegates are hidden from COM so that .NET handlers
 * can be typed against each method.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("F2C901DF-0E2D-4715-9DE9-E69206ADF0C0")]
    public interface ITradeStudyEvents
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        void StartToolRun();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        void EndToolRun();
    }
 
    [ComVisible(false)]
    public delegate void ITradeStudyEvents_StartToolRunEventHandler();
 
    [ComVisible(false)]
    public delegate void ITradeStudyEvents_EndToolRunEventHandler();
}
