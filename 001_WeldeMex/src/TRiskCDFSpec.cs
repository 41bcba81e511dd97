/*
 * Reserves a 400-byte block that matches a native type, with Destroy forwarding a pointer to
 * Module1 for teardown.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

#pragma warning disable CS1591
[StructLayout( LayoutKind.Sequential, Size = 400), NativeCppClass, UnsafeValueType]
public struct TRiskCDFSpec
#pragma warning restore CS1591
{
    private long m_Storage;
#region Struct Operators
    [SpecialName]
    public unsafe static void Destroy( TRiskCDFSpec* Value )
    {
        Module1.DestroyRiskCDFSpec( Value );
    }
#endregion Struct Operators
    #pragma warning disable CS1591
    [StructLayout( LayoutKind.Sequential, Size = 24), NativeCppClass, UnsafeValueType]
    internal struct EntryValues
    #pragma warning restore CS1591
    {
        /// <summary>
        /// Only one 8-byte double is named; Size holds the other 16 of the 24 bytes.
        /// </summary>
        private double m_Value;
    }
}
