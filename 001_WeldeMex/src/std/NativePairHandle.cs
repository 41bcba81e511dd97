/*
 * Reserves a 16-byte native handle whose Destroy releases it through Module1.ReleaseContainer.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace std
{
    #pragma warning disable CS1591
    [StructLayout( LayoutKind.Sequential, Size = 16), NativeCppClass]
    public struct NativePairHandle
    #pragma warning restore CS1591
    {
        private long m_Storage;
#region Struct Operators
        [SpecialName]
        public unsafe static void Destroy( NativePairHandle* Value )
        {
            // The same pointer is passed under two types, ContainerBase2 and ContainerHead, so
            // both arguments refer to this one 16-byte block.
            Module1.ReleaseContainer( (ContainerBase2*)Value, (ContainerHead*)Value );
        }
#endregion Struct Operators
    }
}
