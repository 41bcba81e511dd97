/*
 * Declares local, type-equivalent copies of Excel's _Workbook and _Worksheet COM interfaces,
 * holding the workbook and worksheet members listed here. ComImport and Guid tie each declaration
 * to Excel's interface of that GUID. TypeIdentifier lets the runtime treat it as the same type as
 * other declarations carrying that GUID, and each DispId routes a call to the matching Excel
 * member.
 */
namespace Microsoft.Office.Interop.Excel
{
    /// <summary>
    /// The Guid must match the one Excel registers for _Workbook, otherwise the runtime sees an
    /// unrelated interface and casting Excel workbook objects to it fails.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("000208DA-0000-0000-C000-000000000046")]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface _Workbook
    {
        /// <summary>
        /// LCIDConversion(3) makes the marshaler add the locale ID as a fourth unmanaged argument
        /// after SaveChanges, Filename and RouteWorkbook. All three are optional VARIANTs, so a
        /// caller can pass Type.Missing for any it omits.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(277)]
        [System.Runtime.InteropServices.LCIDConversionAttribute(3)]
        void Close([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object SaveChanges, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object Filename, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object RouteWorkbook);
            
        [System.Runtime.InteropServices.DispIdAttribute(110)]
        string Name
        {
            [System.Runtime.InteropServices.DispIdAttribute(110)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// Names and Worksheets are read-only here and return Excel's Names and Sheets collections
        /// as COM interface pointers.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(442)]
        Microsoft.Office.Interop.Excel.Names Names
        {
            [System.Runtime.InteropServices.DispIdAttribute(442)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(494)]
        Microsoft.Office.Interop.Excel.Sheets Worksheets
        {
            [System.Runtime.InteropServices.DispIdAttribute(494)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("000208D8-0000-0000-C000-000000000046")]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface _Worksheet
    {
        /// <summary>
        /// With LCIDConversion(0), the locale ID is Activate's only unmanaged argument.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(304)]
        [System.Runtime.InteropServices.LCIDConversionAttribute(0)]
        void Activate();

        /// <summary>
        /// Unlike _Workbook.Name, this Name has a setter, so a worksheet can be renamed. Both
        /// accessors marshal the value as a BSTR under DispId 110.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(110)]
        string Name
        {
            [System.Runtime.InteropServices.DispIdAttribute(110)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;

            [System.Runtime.InteropServices.DispIdAttribute(110)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Per LCIDConversion(1), the optional Replace VARIANT comes first and the locale ID
        /// second.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(235)]
        [System.Runtime.InteropServices.LCIDConversionAttribute(1)]
        void Select([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object Replace);

        /// <summary>
        /// Both accessors pass the locale ID first, and the setter passes the XlSheetVisibility
        /// value after it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(558)]
        Microsoft.Office.Interop.Excel.XlSheetVisibility Visible
        {
            [System.Runtime.InteropServices.DispIdAttribute(558)]
            [System.Runtime.InteropServices.LCIDConversionAttribute(0)]
            get;

            [System.Runtime.InteropServices.DispIdAttribute(558)]
            [System.Runtime.InteropServices.LCIDConversionAttribute(0)]
            [param: System.Runtime.InteropServices.In()]
            set;
        }

        [System.Runtime.InteropServices.DispIdAttribute(238)]
        Microsoft.Office.Interop.Excel.Range Cells
        {
            [System.Runtime.InteropServices.DispIdAttribute(238)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// ChartObjects returns a plain IDispatch object rather than a typed interface, so callers
        /// must cast it or use late binding. Index is optional, and the locale ID follows it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1060)]
        [System.Runtime.InteropServices.LCIDConversionAttribute(1)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object ChartObjects([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional,
            System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);

        [System.Runtime.InteropServices.DispIdAttribute(241)]
        Microsoft.Office.Interop.Excel.Range Columns
        {
            [System.Runtime.InteropServices.DispIdAttribute(241)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// IndexerName("Range") exposes DispId 197 as a C# indexer, so sheet[cell1] or sheet[cell1,
        /// cell2] returns a Range. Cell2 is optional, and both arguments are passed as VARIANTs.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerNameAttribute("Range")]
        [System.Runtime.InteropServices.DispIdAttribute(197)]
        Microsoft.Office.Interop.Excel.Range this[[System.Runtime.InteropServices.In()][System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object Cell1, [System.Runtime.InteropServices.InAttribute()][System.Runtime.InteropServices.OptionalAttribute()][System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)] object Cell2]
        {
            [System.Runtime.InteropServices.DispIdAttribute(197)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Rows, like Columns and Cells, returns a Range spanning the whole sheet along that axis.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(258)]
        Microsoft.Office.Interop.Excel.Range Rows
        {
            [System.Runtime.InteropServices.DispIdAttribute(258)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }
    }
}
