using System;
using WeldeMex.Aceit.AcesFile;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>
    /// This object contains the detailed data about a specific Milestone.
    /// </summary>
    public partial class AceMilestone : PropertyNotifier, IDisposable
    {
        bool m_IsPersonal;
        unsafe TMilestone* m_Milestone;
        unsafe TMSProfile* m_MSProfiles;

        /// <summary>
        /// The workbook links to Personal links when editing them.  Setting this will create a Personal copy
        /// of the data and keep the Workbook linked to the original or make it a standalone copy.
        /// </summary>
        public unsafe bool IsLinked
        {
            get { return !m_IsPersonal; }
            set
            {
                // Only the linked-to-personal change acts: setting true, or setting false on a
                // milestone that is already personal, leaves it as it is.
                if (!m_IsPersonal && !value)
                {
                    // From here m_Milestone points at the copy made by MallocAndInit, so later
                    // edits go to that copy.
                    this.m_Milestone = (TMilestone*)AceMilestone.MallocAndInit(this.m_Milestone);
                    this.m_IsPersonal = true;

                }
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Release all unmanaged resources associated with this object.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            // Only the explicit Dispose path releases resources; with disposing false nothing is
            // released.
            if (disposing)
            {
                ReleaseResources();
            }
        }

        /// <summary>
        /// Call our Dispose routine to clean up, then suppress garbage collection since we already did it
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
