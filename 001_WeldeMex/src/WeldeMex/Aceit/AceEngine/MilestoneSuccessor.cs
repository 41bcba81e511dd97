/*
 * Represents a successor entry that links to a milestone, records the milestone profile that uses
 * it, and records which milestone attribute it refers to. The copy constructor deep-copies the
 * milestone, and it disposes the base part if any step fails. Dispose(true) releases the owned
 * milestone before base cleanup.
 */
using WeldeMex.Aceit.Util.Wpf;
using System.ComponentModel;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine;

public class MilestoneSuccessor : SuccessorBase
{
  #region Enumerations

  /// <summary>
  /// The converter displays each member by its Description text rather than by its identifier.
  /// </summary>
  [TypeConverter(typeof(EnumDescriptionTypeConverter))]
  public enum AttributeEnum
  {
    [Description("ID")]
    ID,

    [Description("Equation")]
    Date,

    [Description("Cumulative Spent (%)")]
    PctSpent
  }
  #endregion Enumerations

  private string m_UsedInMilestoneProfile;
  private AceMilestone m_MilestoneSuccessor;
  private AttributeEnum m_MilestoneAttribute;

  public MilestoneSuccessor(MilestoneSuccessor Source) : base(Source)
  {
    // Becomes true only after every field is copied. Any exception before that point leaves it
    // false, so the finally block disposes the base part.
    var bDoDelete = false;

    try
    {
      var oMilestone = Source.m_MilestoneSuccessor;

      if (oMilestone == null)
      {
        m_MilestoneSuccessor = null;
      }
      else
      {
        // A new AceMilestone is built from the source's milestone, so this instance owns and later
        // disposes its own copy.
        m_MilestoneSuccessor = new AceMilestone(oMilestone);
      }

      m_UsedInMilestoneProfile = Source.m_UsedInMilestoneProfile;
      m_MilestoneAttribute     = Source.m_MilestoneAttribute;

      bDoDelete = true;
    }
    finally
    {
      if (!bDoDelete) base.Dispose(true);
    }
  }

  private void free_m_MilestoneSuccessor()
  {
    m_MilestoneSuccessor?.Dispose();
    m_MilestoneSuccessor = null;
    // The profile name is cleared along with the milestone.
    m_UsedInMilestoneProfile = null;
  }

  public string UsedInMilestoneProfile => m_UsedInMilestoneProfile;

  public AceMilestone Milestone => m_MilestoneSuccessor;

  public AttributeEnum MilestoneAttribute => m_MilestoneAttribute;

  [HandleProcessCorruptedStateExceptions]
  protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
  {
    if (disposing)
    {
      try
      {
        free_m_MilestoneSuccessor();
      }
      finally
      {
        // Base cleanup runs even if freeing the milestone throws.
        base.Dispose(true);
      }
    }
    else
    {
      base.Dispose(false);
    }
  }
}
