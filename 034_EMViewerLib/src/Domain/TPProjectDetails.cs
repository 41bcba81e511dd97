namespace EMViewerLib.Domain
{
    /// <summary>
    /// A project as the project list shows it (name, owner, cost, last calculated), or a project
    /// file to open.
    /// </summary>
    public class TPProjectDetails
    {
        public string Name { get; set; }
        public string Owner { get; set; }
        public string EstimatedCost { get; set; }
        public string Calculated { get; set; }
        public string FileName { get; set; }
    }
}
