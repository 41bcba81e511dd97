namespace TPDotNetDll.Templates
{
    /// <summary>
    /// Name is used for the file and the path, it normally stores no space.
    /// Title is used for display, some templates' title stores a space at the end.
    /// </summary>
    public class TemplateNameTitle
    {
        private readonly string _name;
        private readonly string _title;

        public string Name => _name;
        public string Title => _title;

        /// <summary>
        /// Values are stored as given without trimming, so a title with a trailing space compares
        /// unequal to its trimmed form.
        /// </summary>
        public TemplateNameTitle(string name, string title)
        {
            _name = name;
            _title = title;
        }
    }
}
