/*
 * Exposes CaseResultsCollection items through the non-generic ICollection contract. CopyTo drains
 * the enumerator returned by GetEnumerator into a caller-supplied array. The nested Iterator holds
 * an unmanaged collection pointer, a pointer to the current position and a first-time flag. Its
 * Dispose delegates cleanup to GC_Dispose and then suppresses finalization.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine;

public partial class CaseResultsList : CaseResultsBase, ICollection, IEnumerable, IEnumerable<CaseResultsCollection>
{
  public virtual int Count { get; }

  public virtual bool IsSynchronized => false;

  public virtual object SyncRoot => this;

  public virtual void CopyTo(Array myArr, int index)
  {
    IEnumerator myEnum = GetEnumerator();

    try
    {
      while (myEnum.MoveNext())
      {
        CaseResultsCollection val = (CaseResultsCollection)myEnum.Current;
        // Post-incrementing index fills consecutive slots. For example, three items copied from
        // index 2 land in slots 2, 3 and 4, and SetValue throws if the array ends sooner.
        myArr.SetValue(val, index++);
      }
    }
    finally
    {
      // Runs whether or not the copy loop throws, so the iterator is released either way.
      if (myEnum is IDisposable disp) disp.Dispose();
    }
  }

  public partial class Iterator : IEnumerator<CaseResultsCollection>
  {
    private long m_CreateTime;
    private unsafe RawRecordBb* m_Collection;
    private unsafe TResultsManager.iterator* m_Current;
    private bool IsFirstTime;

    public virtual CaseResultsCollection Current { get; }

    object IEnumerator.Current { get; }

    #region IDisposable Members

    protected virtual void Dispose(bool disposing)
    {
      if (disposing) GC_Dispose();
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
    #endregion IDisposable Members
  }
}
