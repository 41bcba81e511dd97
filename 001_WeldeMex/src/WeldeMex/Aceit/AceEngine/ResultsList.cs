/*
 * Exposes Results items through the non-generic ICollection contract. CopyTo drains the enumerator
 * from GetEnumerator into a caller's array. The nested Iterator keeps an unmanaged collection
 * pointer, a current-position pointer and a first-time flag. Its Dispose calls GC_Dispose and
 * suppresses finalization.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine;

public partial class ResultsList : ResultsBase, ICollection, IEnumerable, IEnumerable<Results>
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
        Results val = (Results)myEnum.Current;
        // Items go into consecutive slots from the starting index. SetValue throws if the array
        // runs out or the element type does not match.
        myArr.SetValue(val, index++);
      }
    }
    finally
    {
      // The enumerator is released even when the copy fails midway.
      if (myEnum is IDisposable disp) disp.Dispose();
    }
  }

  public partial class Iterator : IEnumerator<Results>
  {
    private long m_CreateTime;
    private unsafe RawRecordAg* m_Collection;
    private unsafe TCaseResults.iterator* m_Current;
    private bool IsFirstTime;

    public virtual Results Current { get; }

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
