/*
 * Exposes an AppropriationCache through callback delegates whose parameters and return values
 * carry interop marshalling attributes. The callbacks inflate a value by code or by term, test
 * whether an appropriation exists by code or by term, and map between terms and codes. The
 * constructor builds each delegate instance once and keeps it in a field, so each one stays
 * referenced for as long as this object lives. Term arguments arrive as pointers to
 * null-terminated byte strings and are turned into managed strings before the cache is queried.
 * Dispose clears the cache reference, after which any callback that reads m_Cache would throw.
 */
using System;
using System.Runtime.InteropServices;
using WeldeMex.Aceit.Librarian.Inflation;

internal partial class InflateDelegate : IDisposable
{
    /// <summary>
    /// Set once by the constructor and cleared by Dispose; the lookup and inflation callbacks all
    /// read it.
    /// </summary>
    private AppropriationCache m_Cache = null;

    public unsafe InflateDelegate(AppropriationCache Cache)
    {
        m_Cache = Cache;

        m_CodeDelegate = new CodeDelegate(InflateCode);
        m_TermDelegate = new TermDelegate(InflateTerm);
        m_HasCodeDelegate = new HasCodeDelegate(HasAppropriationByCode);
        m_HasTermDelegate = new HasTermDelegate(HasAppropriationByTerm);
        m_GetCodeFromTermDelegate = new GetCodeFromTermDelegate(GetCodeFromTerm);
        m_GetTermFromCodeDelegate = new GetTermFromCodeDelegate(GetTermFromCode);
    }

    /// <summary>
    /// The I1 attributes marshal the bool result and the flag as single bytes when the delegate is
    /// called through interop.
    /// </summary>
    [return: MarshalAs(UnmanagedType.I1)]
    private unsafe delegate bool HasCodeDelegate(Int32 code, [MarshalAs(UnmanagedType.I1)] bool IncludeActiveTables);
    private Delegate m_HasCodeDelegate = null;

    [return: MarshalAs(UnmanagedType.I1)]
    private bool HasAppropriationByCode(int code, [MarshalAs(UnmanagedType.I1)] bool IncludeActiveTables)
    {
        bool HasObject = false;

        // The cache reports through HasObject whether the found appropriation is already held; if
        // it is not, the branch below adds it to m_Cache.Appropriations before returning true.
        Appropriation Obj = m_Cache.FindAppropriationByCode(code, IncludeActiveTables, ref HasObject);
        if (Obj != null)
        {
            if (!HasObject)
                m_Cache.Appropriations.Add(Obj);

            return true;
        }
        else
            return false;
    }

    [return: MarshalAs(UnmanagedType.I1)]
    private unsafe delegate bool HasTermDelegate(sbyte* term, [MarshalAs(UnmanagedType.I1)] bool IncludeActiveTables);
    private Delegate m_HasTermDelegate = null;

    [return: MarshalAs(UnmanagedType.I1)]
    private unsafe bool HasAppropriationByTerm(sbyte* term, [MarshalAs(UnmanagedType.I1)] bool IncludeActiveTables)
    {
        bool HasObject = false;

        // Same flow as HasAppropriationByCode, but the key is the term text read from the
        // null-terminated byte string.
        Appropriation Obj = m_Cache.FindAppropriationByTerm(new string(term), IncludeActiveTables, ref HasObject);
        if (Obj != null)
        {
            if (!HasObject)
                m_Cache.Appropriations.Add(Obj);

            return true;
        }
        else
            return false;
    }

    private unsafe delegate int GetCodeFromTermDelegate(sbyte* term);
    private Delegate m_GetCodeFromTermDelegate = null;

    private unsafe int GetCodeFromTerm(sbyte* term)
    {
        // A miss returns 0, so the caller must treat 0 as "no match".
        Appropriation Obj = m_Cache.FindAppropriation(new string(term), true);

        if (Obj == null)
            return 0;
        else
            return Obj.Code;
    }

    private unsafe delegate std.NodeHeadPointer* GetTermFromCodeDelegate(std.NodeHeadPointer* p0, int code);
    private Delegate m_GetTermFromCodeDelegate = null;

    private unsafe delegate double TermDelegate(sbyte* code, double value, short formYear, short toYear, int method);
    private Delegate m_TermDelegate = null;

    private unsafe double InflateTerm(sbyte* term, double value, short fromYear, short toYear, int method)
    {
        return m_Cache.InflateByTerm(new string(term), value, fromYear, toYear, (InflationMethodEnum)method);
    }

    private delegate double CodeDelegate(int code, double value, short fromYear, short toYear, int method);
    private Delegate m_CodeDelegate = null;

    private double InflateCode(Int32 code, Double value, Int16 fromYear, Int16 toYear, Int32 method)
    {
        // The int method is cast straight to InflationMethodEnum, and C# enum casts do no range
        // check, so an undefined value passes unchanged to the cache.
        return m_Cache.InflateByCode(code, value, fromYear, toYear, (InflationMethodEnum)method);
    }

    protected virtual void Dispose([MarshalAs(UnmanagedType.I1)] bool disposing)
    {
        if (disposing)
        {
            m_Cache = null;

            if (m_CodeDelegate is IDisposable)
                ((IDisposable)m_CodeDelegate).Dispose();

            if (m_TermDelegate is IDisposable)
                ((IDisposable)m_TermDelegate).Dispose();

            if (m_HasCodeDelegate is IDisposable)
                ((IDisposable)m_HasCodeDelegate).Dispose();

            if (m_HasTermDelegate is IDisposable)
                ((IDisposable)m_HasTermDelegate).Dispose();

            if (m_GetCodeFromTermDelegate is IDisposable)
                ((IDisposable)m_GetCodeFromTermDelegate).Dispose();

            if (m_GetTermFromCodeDelegate is IDisposable)
                ((IDisposable)m_GetTermFromCodeDelegate).Dispose();
        }
    }

    public void Dispose()
    {
        Dispose(true);
        GC.SuppressFinalize(this);
    }
}
