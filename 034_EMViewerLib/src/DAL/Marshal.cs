// Releases a COM object only when it is one. The Excel objects here come from the interop stand-in
// (stubs/Microsoft.Office.Interop.Excel) and are plain managed objects, which
// System.Runtime.InteropServices.Marshal refuses; inside this namespace this class is found first.
namespace EMViewerLib.DAL
{
    internal static class Marshal
    {
        public static int ReleaseComObject(object o)
        {
            return System.Runtime.InteropServices.Marshal.IsComObject(o) ? System.Runtime.InteropServices.Marshal.ReleaseComObject(o) : 0;
        }

        public static int FinalReleaseComObject(object o)
        {
            return System.Runtime.InteropServices.Marshal.IsComObject(o) ? System.Runtime.InteropServices.Marshal.FinalReleaseComObject(o) : 0;
        }
    }
}
