/*
 * Reserves a 96-byte native block with a nested 120-byte one; Destroy passes the pointer to
 * Module1.DestroySessionFormat for teardown.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

[StructLayout( LayoutKind.Sequential, Size = 96), NativeCppClass, UnsafeValueType]
public struct TSessionFormat
{
    private long m_Storage;
    [SpecialName]
    public unsafe static void Destroy( TSessionFormat* Value )
    {
        Module1.DestroySessionFormat( Value );
    }
    [StructLayout( LayoutKind.Sequential, Size = 120), NativeCppClass, UnsafeValueType, CLSCompliant( false )]
    public struct TModifyAction
    {
        private long m_Storage;
    }
}
