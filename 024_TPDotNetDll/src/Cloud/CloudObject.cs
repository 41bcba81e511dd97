using System;
using System.Linq;
using Amazon.S3.Model;
//Image
using System.Drawing;

namespace TPDotNetDll.Cloud
{
    /// <summary>
    /// This is a wrapper class for cloud driver objects.
    /// </summary>
    public class CloudObject
    {
        /// <summary>
        /// Name of the Object
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Path of the object, a folder/file tring
        /// </summary>
        public string Path { get; set; }
        /// <summary>
        /// Metadata Collection of the object
        /// </summary>
        public MetadataCollection MetadataCollection { get; set; }
        /// <summary>
        /// File size by byte
        /// </summary>
        public double FileByteSize { get; set; }
        /// <summary>
        /// Bitmap of the object
        /// </summary>
        public System.Drawing.Image Image { get; set; }

        /// <summary>
        /// Image stays null unless a preview was found; MetadataCollection starts empty so
        /// GetMetaData can be called on any instance.
        /// </summary>
        public CloudObject() 
        {
            this.Name = "";
            this.Path = "";
            this.MetadataCollection = new MetadataCollection();
            this.Image = null;
        }

        /// <summary>
        /// The key must match a stored key exactly; a missing one gives an empty string rather than
        /// null.
        /// </summary>
        public string GetMetaData(string key) 
        {
            if (!MetadataCollection.Keys.Contains(key)) 
            {
                return "";
            }

            return MetadataCollection[key];
        }
    }
}
