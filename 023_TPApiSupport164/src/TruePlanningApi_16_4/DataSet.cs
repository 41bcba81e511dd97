/*
 * Declares the COM interface to the data set. The runtime binds it by its GUID, and each DispId
 * fixes the dispatch id of one method. Every grid is addressed by a zero-based index. Arrays come
 * back as System.Array, which TPApiSupport casts to object[,]. Strings cross as BSTR, and
 * GridOptions and Value cross as COM interfaces.
 */
using System;
using System.Runtime.InteropServices;

namespace TruePlanningApi_16_4 {
    [ComImport, Guid("034501ED-76BE-4A8E-A340-252E06308198")]
    public partial interface DataSet {
        [DispId(1)]
        int GetDataGridCount();

        [DispId(2)]
        int GetRowCount([In] int gridIndex);

        [DispId(3)]
        int GetColumnCount([In] int gridIndex);

        [DispId(5)]
        void SetString([In] int gridIndex, [In, MarshalAs(UnmanagedType.Interface)] GridOptions GridOptions, [In] int rowIndex, [In] int columnIndex, [In, MarshalAs(UnmanagedType.BStr)] string pVal);

        [DispId(6)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Value GetValue([In] int gridIndex, [In] int rowIndex, [In] int columnIndex);

        [DispId(7)]
        void SetValue([In] int gridIndex, [In, MarshalAs(UnmanagedType.Interface)] GridOptions GridOptions, [In] int rowIndex, [In] int columnIndex, [In, MarshalAs(UnmanagedType.Interface)] Value pVal);

        /// <summary>
        /// Returns only the filled cells, as rows of (row index, column index, value).
        /// </summary>
        [DispId(10)]
        System.Array GetGrid([In] int gridIndex);

        [DispId(11)]
        void SetGrid([In] int gridIndex, [In, MarshalAs(UnmanagedType.Interface)] GridOptions GridOptions, [In] System.Array pVal);

        /// <summary>
        /// Row i describes column i, and element [i, 0] is the column's caption.
        /// </summary>
        [DispId(13)]
        System.Array GetColumnDescriptor([In] int gridIndex);

        [DispId(14)]
        void ClearData();

        [DispId(15)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetGridName([In] int gridIndex);

        /// <summary>
        /// Keeps the grid whose name matches gridName and clears all the others.
        /// </summary>
        [DispId(16)]
        void ClearDataButKeepThisGrid([In, MarshalAs(UnmanagedType.BStr)] string gridName);
    }
}
