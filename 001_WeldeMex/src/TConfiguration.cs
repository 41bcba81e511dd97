/*
 * Gives managed code fixed-size views of native configuration data: each struct reserves a byte
 * block through its StructLayout Size, and Destroy hands a pointer to Module1 for teardown.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

[StructLayout( LayoutKind.Sequential, Size = 376), NativeCppClass, UnsafeValueType]
public partial struct TConfiguration
{
    /// <summary>
    /// One long is declared, but Size reserves 376 bytes, so neither the fields nor Size should
    /// change without the native side changing too.
    /// </summary>
    private long m_Storage;
    [SpecialName]
    public unsafe static void Destroy( TConfiguration* Value )
    {
        Module1.DestroyConfiguration( Value );
    }
    [StructLayout( LayoutKind.Sequential, Size = 24), NativeCppClass, CLSCompliant( false )]
    public struct TOutputLevelList
    {
        private long m_Storage;
    }
    [StructLayout( LayoutKind.Sequential, Size = 72), NativeCppClass, UnsafeValueType, CLSCompliant( false )]
    public struct TInflationTable
    {
        private long m_Storage;
    }
    [StructLayout( LayoutKind.Sequential, Size = 24), NativeCppClass, CLSCompliant( false )]
    public struct TInflationTableList
    {
        private long m_Storage;
    }
}
