/*
 * Declares ICustomDesignPoint, a COM dispatch interface whose two methods have no managed body and
 * are sent through IDispatch::Invoke as DispIds 1 and 2. Those numbers and the GUID must match the
 * COM object, while string arguments cross as BSTRs.
 */
namespace ModelCenter
{
    [
        System.Runtime.InteropServices.ComImport(),
        System.Runtime.InteropServices.Guid("214FB734-840B-4BC1-A063-1D2DFA0C6D0A"),
        System.Runtime.InteropServices.InterfaceType(
        System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch),
        System.Runtime.InteropServices.TypeLibType(
        System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)
    ]
    public interface ICustomDesignPoint
    {

        /// <summary>
        /// isNumeric, isValid and isInput are declared as int, not bool, so they cross as 32-bit
        /// integers. A C# bool therefore needs an explicit conversion such as flag ? 1 : 0. Each of
        /// the five strings becomes its own BSTR.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1)]
        void addVariable([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string name,
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string equation,
        int isNumeric, int isValid, int isInput,
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string type,
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string units,
        [System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string value);

        [System.Runtime.CompilerServices.MethodImpl(
        System.Runtime.CompilerServices.MethodImplOptions.PreserveSig |
        System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(2)]
        void runFailed([System.Runtime.InteropServices.MarshalAs(
        System.Runtime.InteropServices.UnmanagedType.BStr)] string reason);
    }

}
