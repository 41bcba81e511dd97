// Releases a COM object only when it is one. Word here comes from the interop stand-in
// (stubs/Microsoft.Office.Interop.Word) as a plain managed object, which
// System.Runtime.InteropServices.Marshal refuses; inside this namespace this class is found first.
namespace TrueBOE
{
    internal static class Marshal
    {
        public static int ReleaseComObject(object o)
        {
            return System.Runtime.InteropServices.Marshal.IsComObject(o) ? System.Runtime.InteropServices.Marshal.ReleaseComObject(o) : 0;
        }
    }
}
