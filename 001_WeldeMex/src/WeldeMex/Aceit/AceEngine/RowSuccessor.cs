/*
 * Represents a successor entry that links to a row and records a column and a parent flag. The
 * copy constructor deep-copies the row and disposes the base part if copying fails. Dispose(true)
 * frees the owned row before base cleanup.
 */
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine;

public class RowSuccessor : SuccessorBase
{
  private int m_UsedOnCol;
  private bool m_IsParent;
  private Row m_RowSuccessor;

  public RowSuccessor(RowSuccessor Source) : base(Source)
  {
    // Becomes true only after every field is copied. If an exception occurs earlier, the finally
    // block disposes the base part.
    var bDoDelete = false;

    try
    {
      m_UsedOnCol   = Source.m_UsedOnCol;
      m_IsParent    = Source.m_IsParent;
      var oRow = Source.m_RowSuccessor;

      if (oRow == null)
      {
        m_RowSuccessor = null;
      }
      else
      {
        // A new Row is built from the source's row, so each instance owns and disposes its own
        // copy.
        m_RowSuccessor = new Row(oRow);
      }

      bDoDelete = true;
    }
    finally
    {
      if (!bDoDelete) base.Dispose(true);
    }
  }

  private void free_m_RowSuccessor()
  {
    m_RowSuccessor?.Dispose();
    m_RowSuccessor = null;
  }

  public int UsedOnCol => m_UsedOnCol;

  public bool IsParent => m_IsParent;

  public Row Row => m_RowSuccessor;

  [HandleProcessCorruptedStateExceptions]
  protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
  {
    if (disposing)
    {
      try
      {
        free_m_RowSuccessor();
      }
      finally
      {
        // Base cleanup runs even if freeing the row throws.
        base.Dispose(true);
      }
    }
    else
    {
      base.Dispose(false);
    }
  }
}
