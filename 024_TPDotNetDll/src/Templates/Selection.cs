/*
 * Holds a template filter made of a category text and a keywords text.
 */
namespace TPDotNetDll.Templates
{
    /// <summary>
    /// null,"" are equals; All others are inverse to "equals"
    /// </summary>
    public class Selection
    {
        string _category;
        public string Category
        {
            get { return _category; }
            set
            {
                // The setters turn null into "" so readers need only compare with "". The
                // constructor assigns directly and may store null until a setter or Clear runs.
                if (!string.IsNullOrEmpty(value))
                    _category = value;
                else
                    _category = "";
            }
        }
        string _keywords;
        public string Keywords
        {
            get { return _keywords; }
            set
            {
                if (!string.IsNullOrEmpty(value))
                    _keywords = value;
                else
                    _keywords = "";
            }
        }
        public Selection(string category, string keywords)
        {
            _category = category;
            _keywords = keywords;
        }
        public void Clear()
        {
            _category = "";
            _keywords = "";
        }
    }
}
