/*
 * Holds the eight metadata key names a cloud drive uses for template fields. Each starts as an
 * empty string until the drive's CreateMetaDataDefinition fills it, as the Amazon drive does with
 * x-amz-meta- header names.
 */
namespace TPDotNetDll.Cloud
{
    public class MetaDataDefinition
    {
        public string Title { get; set; }
        public string Subject { get; set; }
        public string Author { get; set; }
        public string Manager { get; set; }
        public string Company { get; set; }
        public string Category { get; set; }
        public string Keywords { get; set; }
        public string Description { get; set; }

        public MetaDataDefinition()
        {
            this.Title = "";
            this.Subject = "";
            this.Author = "";
            this.Manager = "";
            this.Company = "";
            this.Category = "";
            this.Keywords = "";
            this.Description = "";
        }
    }
}
