/*
 * Holds four text settings for an outside program, each starting as an empty string rather than
 * null, plus a copy constructor duplicating another instance's values.
 */
namespace LaunchPadUtility
{
    public class ExternalProduct
    {
        public string Name { get; set; }

        public string ExePath { get; set; }

        public string Extension { get; set; }

        public string DefaultName { get; set; }

        public ExternalProduct()
        {
            Name = string.Empty;
            ExePath = string.Empty;
            Extension = string.Empty;
            DefaultName = string.Empty;
        }

        /// <summary>
        /// Passing null throws NullReferenceException.
        /// </summary>
        public ExternalProduct(ExternalProduct inEP)
        {
            Name = inEP.Name;
            ExePath = inEP.ExePath;
            Extension = inEP.Extension;
            DefaultName = inEP.DefaultName;
        }
    }
}
