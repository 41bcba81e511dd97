using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine.AceActionParameters
{
/// <summary>
/// Parameters for indent action
/// </summary>
public class Indent
{
	/// <summary>
	/// Kept in the order the rows were indented; the list is handed out by reference, so callers
	/// that add to it change this object.
	/// </summary>
	private List<int> m_RowIndexes = new List<int>();  // The rows that were indented
	/// <summary>
	/// A signed number of levels, so a negative value stands for an outdent.
	/// </summary>
	private int m_DeltaIndent = 0;					   // Adjustment to indent level
	private bool m_HasRootChanges = false;			   // True if changes to the root level of the WBS
	/// <summary>
	/// A set, so a parent shared by several indented rows is listed only once.
	/// </summary>
	private HashSet<int> m_ParentRowIndexes = new HashSet<int>();

	/// <summary>
	/// Row indexes that have been indented.
	/// </summary>
	public List<int> RowIndexes
	{ get { return m_RowIndexes; } }

	/// <summary>
	/// Amount of the indent. Measured in number of levels.
	/// </summary>
	public int DeltaIndent
	{ get { return m_DeltaIndent; } }

	/// <summary>
	/// For root level changes
	/// </summary>
	public bool HasRootChanges
	{ get { return m_HasRootChanges; } }

	/// <summary>
	/// For Toggling Base Row
	/// </summary>
	public HashSet<int> ParentRowIndexes
	{ get { return m_ParentRowIndexes; } }
}
}
