using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine.AceActionParameters
{
    /// <summary>
	/// Parameters for toggle row status action
	/// </summary>
	public class ToggleRowStatus
    {
        /// <summary>
        /// Same meaning as in the indent parameters: set when the toggle touches the root level of
        /// the WBS.
        /// </summary>
        private bool m_HasRootChanges = false;                          // True if changes to the root level of the WBS
        /// <summary>
        /// A set, so each parent row index is recorded once however many of its children are
        /// toggled.
        /// </summary>
        private HashSet<int> m_ParentRowIndexes = new HashSet<int>();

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
