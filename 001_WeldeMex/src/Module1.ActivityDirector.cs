internal partial class Module1
{
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static bool IsSupportedAttrId(int AttrID)
    {
        int a;
        // Subtracting 54 and comparing as unsigned admits only 54 through 59; for 53, the result
        // -1 wraps to a huge value and is rejected.
        if ((uint)(AttrID - 54) > 5u)
        {
            a = 0;
        }
        else
        {
            a = 1;
        }
        return (byte)a != 0;
    }

    internal static double RoundUpDouble(double Value)
    {
        // Rounds toward positive infinity, so 2.1 becomes 3 and -1.5 becomes -1.
        return System.Math.Ceiling(Value);
    }

    internal static unsafe void ReportActivityProgress(TActivityDirector* a, int TotalCount, sbyte* Description)
    {
    }

    internal static unsafe void ResetActivityDirector(TActivityDirector* a)
    {
    }

    internal static unsafe void ClearActivityDirector(TActivityDirector* a)
    {
    }

    internal static unsafe int GetErrorCode(TError* a)
    {
        // Returns the int stored in the first four bytes of the TError record.
        return *(int*)a;
    }
}
