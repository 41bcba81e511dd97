/*
 * Reserves a 24-byte native vector, with Copy and Destroy forwarding pointers to Module1.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace std
{
    #pragma warning disable CS1591
    [StructLayout( LayoutKind.Sequential, Size = 24), NativeCppClass]
    public struct NativeVector
    #pragma warning restore CS1591
    {
        private long m_Storage;
#region Struct Operators
        [SpecialName]
        public unsafe static void Copy( NativeVector* Target, NativeVector* Source )
        {
            // Copy skips a null Target entirely and forwards Source without checking it.
            if( Target != null )
            {
                Module1.CopyNativeVector( Target, Source );
            }
        }
        [SpecialName]
        public unsafe static void Destroy( NativeVector* Value )
        {
            // Destroy forwards even a null pointer, with no guard like the one in Copy.
            Module1.DestroyNativeVector( Value );
        }
#endregion Struct Operators
    }
}
