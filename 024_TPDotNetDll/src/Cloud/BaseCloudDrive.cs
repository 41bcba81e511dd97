using System.Collections.Generic;
using System.Linq;
using System.Drawing;

using Amazon.Runtime;

using Amazon;

namespace TPDotNetDll.Cloud
{
    /// <summary>
    /// This class defines basic functionalities of a cloud drive.
    /// </summary>
    public abstract class BaseCloudDrive
    {
        /// <summary>
        /// Check if account credentials are setup correctly
        /// </summary>
        /// <returns></returns>
        public abstract bool CheckRequiredFields();
        /// <summary>
        /// List Bucket objects
        /// </summary>
        /// <param name="fileExtension">null or empty for all files</param>
        /// <param name="imageExtension"></param>
        /// <returns></returns>
        public abstract List<CloudObject> ListBucketObjects(string fileExtension, string imageExtension);
        // Templates
        /// <summary>
        /// Get Templates from bucket 
        /// </summary>
        /// <returns></returns>
        public abstract List<TPDotNetDll.Templates.Template> GetTemplates();
        /// <summary>
        /// Get a file from a bucket
        /// </summary>
        /// <param name="key"></param>
        /// <param name="destnationPath"></param>
        /// <returns></returns>
        public abstract bool GetFile(string key, string destnationPath);
        /// <summary>
        /// Get several files from a bucket
        /// </summary>
        /// <param name="keyDestnationDict"></param>
        /// <returns></returns>
        public abstract bool GetFiles(Dictionary<string, string> keyDestnationDict);
        /// <summary>
        /// Upload a file to a bucket
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public abstract bool UploadFile(UploadFile file);
        /// <summary>
        /// Upload several files to a bucket
        /// </summary>
        /// <param name="files"></param>
        /// <returns></returns>
        public abstract bool UploadFiles(List<UploadFile> files);
        /// <summary>
        /// Delete a file at a cloud drive
        /// </summary>
        /// <param name="key"></param>
        public abstract bool DeleteFile(string key);
        /// <summary>
        /// Delete several files at a cloud drive
        /// </summary>
        /// <param name="keys"></param>
        public abstract bool DeleteFiles(List<string> keys);
        //Template
        /// <summary>
        /// Upload a template file together with its image
        /// </summary>
        /// <param name="template"></param>
        /// <param name="filePath"></param>
        /// <returns></returns>
        public abstract bool UploadTemplate(TPDotNetDll.Templates.Template template, string filePath);
        /// <summary>
        /// Delete a template file together with its image
        /// </summary>
        /// <param name="template"></param>
        /// <returns></returns>
        public abstract bool DeleteTemplate(TPDotNetDll.Templates.Template template);

        //Supporting methods
        public abstract bool IsCloudDriveValidCharactors(string sourceString);
        /// <summary>
        /// Both name methods read InvalidCharactorList, so they depend on FillInvalidCharactors
        /// having filled it; with a null list they throw.
        /// </summary>
        public abstract string ReplaceInvalidCharactors(string sourceString);
        /// <summary>
        /// Called from the base constructor; an override runs before the derived constructor body,
        /// so it must not rely on fields that body sets.
        /// </summary>
        public abstract void FillInvalidCharactors();
        public abstract void CreateMetaDataDefinition();


        /// <summary>
        /// Null here fails CheckRequiredFields.
        /// </summary>
        public RegionEndpoint Region { get; set; }
        public string CloudBucketName { get; set; }
        private List<char> _invalidCharactorList;
        /// <summary>
        /// Setting a new list changes what the name methods reject; FillInvalidCharactors refills
        /// it with the drive's own set.
        /// </summary>
        public List<char> InvalidCharactorList
        {
            get { return _invalidCharactorList; }
            set { _invalidCharactorList = value; }
        }
        /// <summary>
        /// Must be set before any operation; CheckRequiredFields reads its access and secret keys.
        /// </summary>
        public BasicAWSCredentials Credentials { get; set; }
        private MetaDataDefinition _metaDataDefinition;
        public MetaDataDefinition MetaDataDefinition 
        {
            get { return _metaDataDefinition; }
            set { _metaDataDefinition = value; }
        }

        /// <summary>
        /// These abstract calls run before the derived constructor, so at this point Credentials,
        /// Region and CloudBucketName are still null.
        /// </summary>
        public BaseCloudDrive()
        {
            this.CreateMetaDataDefinition();
            this.FillInvalidCharactors();
        }
    }
}
