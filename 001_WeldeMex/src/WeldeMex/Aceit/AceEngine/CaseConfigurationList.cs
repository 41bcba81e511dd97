/*
 * Exposes CaseConfiguration items through the non-generic ICollection contract. CopyTo walks the
 * enumerator returned by GetEnumerator and writes each item into the caller's array. The nested
 * Iterator holds three things: an unmanaged collection pointer, a pointer to the current position,
 * and a first-time flag. Its Dispose hands cleanup to GC_Dispose.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine;

public partial class CaseConfigurationList : CaseConfigurationBase, ICollection, IEnumerable, IEnumerable<CaseConfiguration>
{
  public virtual int Count { get; }

  /// <summary>
  /// The list reports itself as unsynchronized, so callers that share it across threads must lock
  /// on SyncRoot, which is the list itself.
  /// </summary>
  public virtual bool IsSynchronized => false;

  public virtual object SyncRoot => this;

  public virtual void CopyTo(Array myArr, int index)
  {
    IEnumerator myEnum = GetEnumerator();

    try
    {
      while (myEnum.MoveNext())
      {
        CaseConfiguration val = (CaseConfiguration)myEnum.Current;
        // index advances after every write, so items fill consecutive slots starting at the given
        // index. A short array or a wrong element type makes SetValue throw.
        myArr.SetValue(val, index++);
      }
    }
    finally
    {
      // The enumerator is disposed even if SetValue throws partway through the copy.
      if (myEnum is IDisposable disp) disp.Dispose();
    }
  }

  public partial class Iterator : IEnumerator<CaseConfiguration>
  {
    private long m_CreateTime;
    private unsafe RawRecordAj* m_Collection;
    private unsafe ValueCollection.iterator* m_Current;
    private bool IsFirstTime;

    public virtual CaseConfiguration Current { get; }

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
