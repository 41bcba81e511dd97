namespace TrueBOE.Model
{
    /// <summary>
    /// Represents an activity item with a unique name identifier and a description.
    /// </summary>
    public class ActItem
    {
        /// <summary>
        /// DefName identifies the activity; Description is the text shown alongside it.
        /// </summary>
        public string DefName { get; set; }
        public string Description { get; set; }
    }
}
