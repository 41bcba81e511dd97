/*
 * Fixes a 16-byte native layout over a single long field; Destroy passes the block to hzm as both
 * of its arguments.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace std
{
    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    public struct NativeBlock
    {
        private long storage;

        [SpecialName]
        public static unsafe void Destroy(NativeBlock* block)
        {
            Module1.hzm((NodeList*)block, (NodeAllocatorBase*)block);
        }
    }
}
