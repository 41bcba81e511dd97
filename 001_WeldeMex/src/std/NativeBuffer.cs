/*
 * Reserves a 24-byte native buffer and routes copying and destruction through Module1.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace std
{
    #pragma warning disable CS1591
    [StructLayout( LayoutKind.Sequential, Size = 24), NativeCppClass]
    public struct NativeBuffer
    #pragma warning restore CS1591
    {
        private long m_Storage;
#region Struct Operators
        [SpecialName]
        public unsafe static void Copy( NativeBuffer* Target, NativeBuffer* Source )
        {
            // A null Target makes Copy do nothing; Source is passed on unchecked.
            if( Target != null )
            {
                Module1.CopyNativeBuffer( Target, Source );
            }
        }
        [SpecialName]
        public unsafe static void Destroy( NativeBuffer* Value )
        {
            // Takes the pointer as given, with no null check here, unlike Copy.
            Module1.DestroyNativeBuffer( Value );
        }
#endregion Struct Operators
    }
}
