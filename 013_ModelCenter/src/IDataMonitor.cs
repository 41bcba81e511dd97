/*
 * Declares the managed view of a COM automation object that keeps a table of named rows, each of
 * which may carry a link string. The object also holds display flags and its own title, size and
 * position. Every call goes through IDispatch::Invoke, using the Guid and each member's DispId,
 * with no managed body. Row-level members address rows by plain int index and leave range handling
 * to the server.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// FDispatchable marks the interface as callable through IDispatch, so DispId values, not
    /// member order, pick the server member.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("B4009E4E-5E90-4B44-8687-143051AA7400")]
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IDataMonitor
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string getName(int row);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        void setName(int row, [MarshalAs(UnmanagedType.BStr)] string name);
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isRenamed(int row);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string getLink(int row);
        /// <summary>
        /// Unlike setName, setLink returns a bool, and the server decides what false means.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5)]
        bool setLink(int row, [MarshalAs(UnmanagedType.BStr)] string link);
        /// <summary>
        /// addItem takes a name and a link, while addUnlinkedItem takes only a name. Both return an
        /// int chosen by the server.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int addItem([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string link);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(7)]
        int addUnlinkedItem([MarshalAs(UnmanagedType.BStr)] string name);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(8)]
        void removeItem(int row);
        [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void removeLink(int row);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(10)]
        bool getDisplayFullNames();
        /// <summary>
        /// Each flag is a get/set pair on two DispIds, such as 10 and 11, rather than one property,
        /// so reading and writing are separate dispatch calls.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(11)]
        void setDisplayFullNames(bool __MIDL__IDataMonitor0000);
        [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool getAutoDelete();
        [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setAutoDelete(bool __MIDL__IDataMonitor0001);
        [DispId(14), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool getDisplayUnits();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(15)]
        void setDisplayUnits(bool __MIDL__IDataMonitor0002);
        [DispId(0x10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int getColWidth(int col);
        [DispId(0x11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setColWidth(int col, int width);
        [DispId(0x12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool isValid();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string getTitle();
        [DispId(20), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setTitle([MarshalAs(UnmanagedType.BStr)] string title);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x15)]
        int getWidth();
        [DispId(0x16), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int getHeight();
        /// <summary>
        /// Size and position are read one value per call but written as pairs, so setSize and
        /// setLocation change both values in one call.
        /// </summary>
        [DispId(0x17), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setSize(int width, int height);
        [DispId(0x18), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int getX();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x19)]
        int getY();
        [DispId(0x1a), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void setLocation(int x, int y);
    }
}
