using System;
using System.Collections.Generic;

namespace TPDotNetDll.Cloud
{
    /// <summary>
    /// This is a wrapper class when upload objects to cloud drives.
    /// </summary>
    public class UploadFile
    {
        /// <summary>
        /// Key is the name of the object to be uploaded.
        /// </summary>
        public string Key { get; set; }
        /// <summary>
        /// The location where the object resides
        /// </summary>
        public string Path { get; set; }
        /// <summary>
        /// Type of the object
        /// </summary>
        public string Type { get; set; }
        /// <summary>
        /// Customized information belongs to the object
        /// </summary>
        public Dictionary<object, object> MetaData { get; set; }



        /// <summary>
        /// MetaData starts empty rather than null because uploads iterate over it without a check.
        /// Its keys and values are sent through ToString, so neither may be null.
        /// </summary>
        public UploadFile()
        {
            this.Key = "";
            this.Path = "";
            this.Type = "";

            this.MetaData = new Dictionary<object, object>();
        }
    }
}
