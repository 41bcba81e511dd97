namespace TrueBOE.Model
{
    /// <summary>
    /// Class to capture resource definition name and description.
    /// </summary>
    public class ResItem
    {
        /// <summary>
        /// DefName identifies the resource; Description is the text shown alongside it.
        /// </summary>
        public string DefName { get; set; }
        public string Description { get; set; }
    }
}
