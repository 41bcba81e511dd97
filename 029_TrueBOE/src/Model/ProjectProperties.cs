using TrueBOE.Model;

namespace TPApiSupport.ReportData
{
    /// <summary>
    /// The properties of the open project that the report reads (DataEngine.CreateProjectProperties).
    /// </summary>
    public class ProjectProperties
    {
        public Global.ProjectTypes ProjectType { get; set; }

        public ProjectProperties()
        {
            Clear();
        }

        public void Clear()
        {
            ProjectType = Global.ProjectTypes.UNKNOWN;
        }
    }
}
