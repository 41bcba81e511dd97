namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Remote control of ModelCenter.
    /// 
    /// </summary>
    [ComImport, Guid("F036F767-ACF7-4128-823F-74E8B7E53EE9"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface INetworkLocations
    {
        /// <summary>
        /// Remember a remote ModelCenter instance.
        /// 
        /// </summary>
        /// <param name="address">IP address of the remote machine in the form ip_address:port_number (e.g. 127.0.0.1:18641)</param>
        /// <param name="userName">Network login name for the remote machine.</param>
        /// <param name="password">Network login password for the remote machine.</param>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        void add([In, MarshalAs(UnmanagedType.BStr)] string address, [In, MarshalAs(UnmanagedType.BStr)] string userName, [In, MarshalAs(UnmanagedType.BStr)] string password);
        /// <summary>
        /// Check a remote machine IP address for residency in the remote network
        /// 
        /// </summary>
        /// <param name="address">Test IP address.</param>
        /// <returns>
        /// If true, the remote machine IP address was found in the network.
        /// If false, it was not found.
        /// </returns>
        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool exists([In, MarshalAs(UnmanagedType.BStr)] string address);
        /// <summary>
        /// Forget the specified remote host
        /// 
        /// </summary>
        /// <param name="address">IP address of the remote machine in the form ip_address:port_number (e.g. 127.0.0.1:18641)</param>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        void removeAddress([In, MarshalAs(UnmanagedType.BStr)] string address);
    }
}
