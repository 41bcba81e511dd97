/*
 * Wraps one S3 bucket as a cloud drive for listing, downloading, uploading and deleting objects.
 * It also stores templates as a pair of objects: the template file with its fields in user
 * metadata, and a preview image under the same name with the image extension. Each public
 * operation builds a new S3 client from the stored credentials and the per-bucket config chosen by
 * GetConfig, keeps it in a static field for the length of a using block, and disposes it when the
 * block ends; ListAllObjects reads that field, so it works only inside such a block. The base
 * constructor fills the metadata key names and the forbidden-character list before this
 * constructor sets credentials, region and bucket. S3 errors mostly end in a message box and a
 * false or null result rather than an exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Amazon;
using Amazon.S3;
using Amazon.S3.Model;
using Amazon.S3.IO;
using Amazon.Runtime;
using System.IO;
using System.Windows.Forms;

using TPDotNetDll.Templates;


namespace TPDotNetDll.Cloud
{
    /// <summary>
    /// This is a wrapper class for Amazon Cloud Drive
    /// </summary>
    public class AmazonCloudDrive : BaseCloudDrive
    {
        /// <summary>
        /// Static, so it is shared by every instance of the class. Each public operation replaces
        /// it with a new client and disposes that client at the end of its using block, so between
        /// calls it refers to a disposed client.
        /// </summary>
        private static IAmazonS3 _amazonS3Client;
        /// <summary>
        /// Also static. Every new instance's constructor rebuilds it from scratch, so only the
        /// bucket of the most recently constructed instance carries that instance's region; the
        /// other preset bucket falls back to US East 1.
        /// </summary>
        private static Dictionary<string, AmazonS3Config> _bucketToConfigDict;

        /// <summary>
        /// Initiate the client
        /// </summary>
        /// <param name="creds">AWS access key and access secret</param>
        /// <param name="regionName">AWS region name</param>
        /// <param name="bucketName">AWS bucket name</param>
        public AmazonCloudDrive(BasicAWSCredentials creds, string regionName, string bucketName)
        {
            // By this point the base constructor has already run CreateMetaDataDefinition and
            // FillInvalidCharactors, so the metadata names and the character list are ready before
            // any credentials exist.
            this.Credentials = creds;
            // The result is what CheckRequiredFields later tests for null before any S3 call is
            // made.
            this.Region = GetRegionEndPoint(regionName);
            this.CloudBucketName = bucketName;

            // Must run after CloudBucketName is set, because it looks up the bucket name to decide
            // whether to apply this.Region.
            this.CreateBucketToConfigDict();
        }
        /// <summary>
        /// Registers configs for just two preset bucket names, both in US East 1 with transfer
        /// acceleration on. Any other bucket name gets no entry, so GetConfig will later throw for
        /// it.
        /// </summary>
        private void CreateBucketToConfigDict()
        {
            _bucketToConfigDict = new Dictionary<string, AmazonS3Config>();

            string key = "ustemplates";
            AmazonS3Config config = new AmazonS3Config
            {
                RegionEndpoint = Amazon.RegionEndpoint.USEast1,
                UseAccelerateEndpoint = true
            };
            _bucketToConfigDict.Add(key, config);

            key = "ustemplatestest";
            config = new AmazonS3Config
            {
                RegionEndpoint = Amazon.RegionEndpoint.USEast1,
                UseAccelerateEndpoint = true
            };
            _bucketToConfigDict.Add(key, config);

            // When this instance's bucket is one of the presets, its entry is rebuilt with the
            // region given to the constructor. For example, bucket ustemplatestest with region
            // eu-west-1 ends up mapped to EU West 1, with acceleration still on.
            if (_bucketToConfigDict.ContainsKey(this.CloudBucketName))
            {
                // Removed first because Dictionary.Add throws on a duplicate key.
                _bucketToConfigDict.Remove(this.CloudBucketName);
                config = new AmazonS3Config
                {
                    RegionEndpoint = this.Region,
                    UseAccelerateEndpoint = true
                };
                _bucketToConfigDict.Add(this.CloudBucketName, config);
            }
        }
        /// <summary>
        /// Returns the stored config object itself, so the acceleration change below stays in the
        /// shared dictionary for later calls and for other instances using the same bucket.
        /// </summary>
        private AmazonS3Config GetConfig()
        {
            if (_bucketToConfigDict.ContainsKey(this.CloudBucketName))
            {
                AmazonS3Config config = _bucketToConfigDict[this.CloudBucketName];
                // The SDK sends every call to the endpoint set in AWS_ENDPOINT_URL_S3 (such as the local S3
                // replacement, see README), which can't be combined with the accelerate endpoint.
                if (!string.IsNullOrEmpty(Environment.GetEnvironmentVariable("AWS_ENDPOINT_URL_S3")))
                {
                    config.UseAccelerateEndpoint = false;
                }
                return config;
            }

            // Reached for any bucket other than the two presets. None of the catch clauses in this
            // class handle a plain Exception, so it reaches the caller of every S3 operation.
            throw new Exception("Null Amazon config!!!!");
        }
        /// <summary>
        /// Called from the base constructor; clearing an existing list keeps repeated calls from
        /// adding duplicates. The 21 characters added here are what IsCloudDriveValidCharactors
        /// rejects and ReplaceInvalidCharactors turns into underscores.
        /// </summary>
        public override void FillInvalidCharactors()
        {
            if (this.InvalidCharactorList == null)
            {
                this.InvalidCharactorList = new List<char>();
            }
            else
            {
                InvalidCharactorList.Clear();
            }

            this.InvalidCharactorList.Add('\\');
            this.InvalidCharactorList.Add('^');
            this.InvalidCharactorList.Add('`');
            this.InvalidCharactorList.Add('>');
            this.InvalidCharactorList.Add('<');
            this.InvalidCharactorList.Add('{');
            this.InvalidCharactorList.Add('}');
            this.InvalidCharactorList.Add('[');
            this.InvalidCharactorList.Add(']');
            this.InvalidCharactorList.Add('#');
            this.InvalidCharactorList.Add('%');
            this.InvalidCharactorList.Add('?');
            this.InvalidCharactorList.Add('~');
            this.InvalidCharactorList.Add('|');
            this.InvalidCharactorList.Add('&');
            this.InvalidCharactorList.Add('@');
            this.InvalidCharactorList.Add(':');
            this.InvalidCharactorList.Add(',');
            this.InvalidCharactorList.Add('$');
            this.InvalidCharactorList.Add('=');
            this.InvalidCharactorList.Add(';');
        }
        /// <summary>
        /// Uses the S3 user-metadata header names. UploadTemplate writes template fields under
        /// these names, and GetTemplates matches returned metadata keys against them by exact
        /// string comparison.
        /// </summary>
        public override void CreateMetaDataDefinition()
        {
            if (this.MetaDataDefinition == null)
            {
                this.MetaDataDefinition = new MetaDataDefinition();
            }

            this.MetaDataDefinition.Title = "x-amz-meta-title";
            this.MetaDataDefinition.Subject = "x-amz-meta-subject";
            this.MetaDataDefinition.Author = "x-amz-meta-author";
            this.MetaDataDefinition.Manager = "x-amz-meta-manager";
            this.MetaDataDefinition.Company = "x-amz-meta-company";
            this.MetaDataDefinition.Category = "x-amz-meta-category";
            this.MetaDataDefinition.Keywords = "x-amz-meta-keywords";
            this.MetaDataDefinition.Description = "x-amz-meta-description";
        }
        
        // Template Methods

        /// <summary>
        /// Get Templates from bucket 
        /// </summary>
        /// <returns></returns>
        public override List<TPDotNetDll.Templates.Template> GetTemplates()
        {
            // CheckRequiredFields shows its own message box on failure. So a null returned here
            // means missing credentials, region or bucket name, while a null after the try block
            // means an S3 error.
            if (!this.CheckRequiredFields())
            {
                return null;
            }

            // Assigned to the static field because ListAllObjects reads the client from there
            // rather than taking it as an argument.
            _amazonS3Client = new AmazonS3Client(this.Credentials, this.GetConfig());
            using (_amazonS3Client)
            {
                try
                {
                    List<TPDotNetDll.Templates.Template> templates = new List<TPDotNetDll.Templates.Template>();
                    ListObjectsRequest request = new ListObjectsRequest
                    {
                        BucketName = this.CloudBucketName
                    };
                    // ListAllObjects follows the listing across pages, so the whole bucket is
                    // scanned, not just the first page.
                    foreach (var obj in this.ListAllObjects(request))
                    {
                        string path = obj.Key;
                        // Contains matches the extension anywhere in the key, not only at the end,
                        // and Replace below removes every occurrence. For a key made of Budget
                        // followed by the extension, Name becomes Budget and Value keeps the full
                        // key.
                        if (path.Contains(TemplateGlobals.TemplateExtension))
                        {
                            GetObjectRequest getObjectRequest = new GetObjectRequest
                            {
                                BucketName = this.CloudBucketName,
                                Key = obj.Key
                            };
                            // Fetched only for its metadata; the object body is never read, and
                            // the response is disposed with the using block.
                            using (GetObjectResponse response = _amazonS3Client.GetObject(getObjectRequest))
                            {
                                TPDotNetDll.Templates.Template t = new TPDotNetDll.Templates.Template
                                {
                                    Name = path.Replace(TemplateGlobals.TemplateExtension, ""),
                                    Value = path
                                };

                                // Each returned metadata key sets at most one template field, and
                                // keys matching none of the definitions are ignored. Title is
                                // tested on its own, and the remaining fields form a single
                                // else-if chain.
                                foreach (var key in response.Metadata.Keys)
                                {
                                    if (key == this.MetaDataDefinition.Title)
                                    {
                                        t.Title = response.Metadata[key];
                                    }

                                    if (key == this.MetaDataDefinition.Subject)
                                    {
                                        t.Subject = response.Metadata[key];
                                    }
                                    else
                                    {
                                        if (key == this.MetaDataDefinition.Author)
                                        {
                                            t.Author = response.Metadata[key];
                                        }
                                        else
                                        {
                                            if (key == this.MetaDataDefinition.Manager)
                                            {
                                                t.Manager = response.Metadata[key];
                                            }
                                            else
                                            {
                                                if (key == this.MetaDataDefinition.Company)
                                                {
                                                    t.Company = response.Metadata[key];
                                                }
                                                else
                                                {
                                                    if (key == this.MetaDataDefinition.Category)
                                                    {
                                                        t.Category = response.Metadata[key];
                                                    }
                                                    else
                                                    {
                                                        if (key == this.MetaDataDefinition.Keywords)
                                                        {
                                                            t.Keywords = response.Metadata[key];
                                                        }
                                                        else
                                                        {
                                                            if (key == this.MetaDataDefinition.Description)
                                                            {
                                                                t.Description = response.Metadata[key];
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }

                                ////download an image 
                                getObjectRequest.Key = path.Replace(TemplateGlobals.TemplateExtension, TemplateGlobals.ImageExtension);
                                // The request object is reused with its key changed to the image
                                // key, which is the template key with the template extension
                                // replaced by the image extension. Exists asks S3 whether that key
                                // is present before downloading it.
                                S3FileInfo fileInfo = new S3FileInfo(_amazonS3Client, this.CloudBucketName, getObjectRequest.Key);
                                if (fileInfo.Exists)
                                {
                                    using (GetObjectResponse response2 = _amazonS3Client.GetObject(getObjectRequest))
                                    {
                                        using (Stream responseStream = response2.ResponseStream)
                                        {
                                            // The copy goes into a memory stream that is left
                                            // open, because GDI+ needs the source stream to stay
                                            // open for the lifetime of an Image built from it. The
                                            // response stream, by contrast, is disposed right
                                            // after.
                                            MemoryStream imageStream = new MemoryStream();
                                            responseStream.CopyTo(imageStream);
                                            // Rewound because CopyTo leaves the position at the
                                            // end, and FromStream reads from the current position.
                                            imageStream.Position = 0;
                                            t.Image = System.Drawing.Image.FromStream(imageStream);
                                        }
                                    }
                                }
                                else
                                {
                                    // Templates without an uploaded image get the bundled default
                                    // picture, so Image is never left null for a listed template.
                                    t.Image = Properties.Resources.defaultTemplate;
                                }
                                templates.Add(t);
                            }
                        }
                    }
                    return templates;
                }
                catch (AmazonS3Exception amazonS3Exception)
                {
                    // ErrorCode can be null, hence the check before Equals. These two codes get a
                    // credentials message; every other S3 error shows its own message text.
                    if (amazonS3Exception.ErrorCode != null &&
                        (amazonS3Exception.ErrorCode.Equals("InvalidAccessKeyId") ||
                        amazonS3Exception.ErrorCode.Equals("InvalidSecurity")))
                    {
                        MessageBox.Show("Please check the provided AWS Credentials. If you haven't signed up for Amazon S3, please visit http://aws.amazon.com/s3");
                    }
                    else
                    {
                        MessageBox.Show(string.Format("An error occurred with the message '{0}' when listing objects", amazonS3Exception.Message));
                    }
                }

                // Reached only after an S3 error. Exceptions of other types, such as an image that
                // fails to decode, are not caught and leave the method after the client is
                // disposed.
                return null;
            }            
        }

        /// <summary>
        /// Get a file from the bucket
        /// </summary>
        /// <param name="key"></param>
        /// <param name="destnationPath"></param>
        /// <returns></returns>
        public override bool GetFile(string key, string destnationPath)
        {
            // Empty arguments fail before any client is built.
            if (string.IsNullOrEmpty(key) || string.IsNullOrEmpty(destnationPath))
            {
                return false;
            }

            try
            {
                _amazonS3Client = new AmazonS3Client(this.Credentials, GetConfig());
                using (_amazonS3Client)
                {
                    GetObjectRequest request = new GetObjectRequest
                    {
                        BucketName = this.CloudBucketName,
                        Key = key
                    };
                    using (GetObjectResponse response = _amazonS3Client.GetObject(request))
                    {
                        response.WriteResponseStreamToFile(destnationPath);
                    }
                }

                return true;
            }
            catch (AmazonServiceException amazonWebServiceException)
            {
                // A missing key is reported as false, and any other service error is thrown again
                // to the caller. Non-service exceptions, such as local file errors, pass through
                // uncaught.
                if (amazonWebServiceException.ErrorCode == "NoSuchKey")
                {
                    return false;
                }
                else
                {
                    throw amazonWebServiceException;
                }
            }
        }
        /// <summary>
        /// Get several files from the bucket
        /// </summary>
        /// <param name="keyDestnationDict"></param>
        /// <returns></returns>
        public override bool GetFiles(Dictionary<string, string> keyDestnationDict)
        {
            // A null or empty dictionary fails before any client is built.
            if (keyDestnationDict == null || keyDestnationDict.Count == 0)
            {
                return false;
            }

            try
            {
                _amazonS3Client = new AmazonS3Client(this.Credentials, GetConfig());
                using (_amazonS3Client)
                {
                    // Downloads run one after another. The first failure stops the loop, and files
                    // already written for earlier keys stay on disk.
                    foreach (var kvPair in keyDestnationDict)
                    {
                        GetObjectRequest request = new GetObjectRequest
                        {
                            BucketName = this.CloudBucketName,
                            Key = kvPair.Key
                        };
                        using (GetObjectResponse response = _amazonS3Client.GetObject(request))
                        {
                            response.WriteResponseStreamToFile(kvPair.Value);
                        }
                    }
                }

                return true;
            }
            catch (AmazonServiceException amazonWebServiceException)
            {
                // A missing key anywhere in the dictionary turns the whole call into false, with
                // no indication of which key was missing.
                if (amazonWebServiceException.ErrorCode == "NoSuchKey")
                {
                    return false;
                }
                else
                {
                    throw amazonWebServiceException;
                }
            }
        }
        /// <summary>
        /// Acts as a gate for GetTemplates and ListBucketObjects. Each failure shows a message box
        /// before returning false, so callers see only the boolean.
        /// </summary>
        public override bool CheckRequiredFields()
        {
            if (string.IsNullOrEmpty(this.Credentials.GetCredentials().AccessKey) ||
                string.IsNullOrEmpty(this.Credentials.GetCredentials().SecretKey) ||
                this.Region == null)
            {
                MessageBox.Show("The access information is missing or invalid.");
                return false;
            }

            if (string.IsNullOrEmpty(this.CloudBucketName))
            {
                MessageBox.Show("The variable bucketName is not set.");
                return false;
            }

            return true;
            
        }

        /// <summary>
        /// List Bucket objects
        /// </summary>
        /// <param name="fileExtension">null or empty for all files</param>
        /// <param name="imageExtension"></param>
        /// <returns></returns>
        public override List<CloudObject> ListBucketObjects(string fileExtension, string imageExtension)
        {
            // Created before the field check, but a failed check returns null, not this list. An
            // empty bucket, or one with no matching key, returns the empty list.
            List<CloudObject> cloudObjects = new List<CloudObject>();
            if (!this.CheckRequiredFields())
            {
                return null;
            }

            _amazonS3Client = new AmazonS3Client(this.Credentials, this.GetConfig());
            using (_amazonS3Client) 
            {
                try
                {
                    ListObjectsRequest request = new ListObjectsRequest();
                    request.BucketName = this.CloudBucketName;

                    foreach (var obj in this.ListAllObjects(request))
                    {
                        string path = obj.Key;
                        bool accepted = false;
                        // A null or empty fileExtension accepts every key. Otherwise
                        // Path.GetExtension must equal it exactly, dot included and
                        // case-sensitive: for key docs/a.pdf, .pdf is accepted while .PDF or pdf
                        // are not.
                        if (string.IsNullOrEmpty(fileExtension))
                        {
                            accepted = true;
                        }
                        else
                        {
                            if (Path.GetExtension(path) == fileExtension)
                            {
                                accepted = true;
                            }
                        }

                        if (accepted)
                        {
                            GetObjectRequest getObjectRequest = new GetObjectRequest();
                            getObjectRequest.BucketName = this.CloudBucketName;
                            getObjectRequest.Key = obj.Key;
                            using (GetObjectResponse response = _amazonS3Client.GetObject(getObjectRequest))
                            {
                                CloudObject cloudObject = new CloudObject();
                                // With a filter, Replace strips every occurrence of the extension
                                // text from the key, not only the suffix, so docs/a.pdf becomes
                                // docs/a.
                                cloudObject.Name = string.IsNullOrEmpty(fileExtension) ? path : path.Replace(fileExtension, "");
                                cloudObject.Path = path;
                                // ContentLength of the full object response, so FileByteSize is
                                // the object size in bytes.
                                cloudObject.FileByteSize = response.ContentLength;
                                foreach (string key in response.Metadata.Keys)
                                {
                                    // Copies every user-metadata entry of the object into the
                                    // CloudObject's own collection.
                                    cloudObject.MetadataCollection.Add(key, response.Metadata[key]);

                                }
                                ////download an image 
                                if (!string.IsNullOrEmpty(fileExtension))
                                {
                                    // The image key swaps the extension text for imageExtension,
                                    // for example docs/a.pdf to docs/a.png when imageExtension is
                                    // .png. Without a filter no image is looked up, and when no
                                    // image object exists, Image keeps the null set by the
                                    // CloudObject constructor.
                                    getObjectRequest.Key = path.Replace(fileExtension, imageExtension);
                                    S3FileInfo fileInfo = new S3FileInfo(_amazonS3Client, this.CloudBucketName, getObjectRequest.Key);
                                    if (fileInfo.Exists)
                                    {
                                        using (GetObjectResponse response2 = _amazonS3Client.GetObject(getObjectRequest))
                                        {
                                            using (Stream responseStream = response2.ResponseStream)
                                            {
                                                cloudObject.Image = System.Drawing.Image.FromStream(responseStream);
                                            }
                                        }
                                    }
                                }
                                cloudObjects.Add(cloudObject);
                            }
                        }

                    }
                    return cloudObjects;
                }
                catch (AmazonS3Exception amazonS3Exception)
                {
                    if (amazonS3Exception.ErrorCode != null &&
                        (amazonS3Exception.ErrorCode.Equals("InvalidAccessKeyId") ||
                        amazonS3Exception.ErrorCode.Equals("InvalidSecurity")))
                    {
                        MessageBox.Show("Please check the provided AWS Credentials. If you haven't signed up for Amazon S3, please visit http://aws.amazon.com/s3");
                    }
                    else
                    {
                        MessageBox.Show(string.Format("An error occurred with the message '{0}' when listing objects", amazonS3Exception.Message));
                    }
                }

                // Reached only after an S3 error. Other exception types leave the method uncaught.
                return null;
            }            
        }

        /// <summary>
        /// Upload a file to the bucket
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public override bool UploadFile(UploadFile file)
        {
            // Only a null file is rejected up front; Key, Path and Type are passed to S3 as given.
            if (file == null)
            {
                return false;
            }

            _amazonS3Client = new AmazonS3Client(Credentials, GetConfig());
            using (_amazonS3Client)
            {
                try
                {
                    // FilePath makes the SDK read the upload body from that local file.
                    PutObjectRequest request = new PutObjectRequest()
                    {
                        BucketName = this.CloudBucketName,
                        Key = file.Key,
                        FilePath = file.Path,
                        ContentType = file.Type
                    };

                    // ToString is called on every metadata value, so a null value throws and lands
                    // in the general catch below, ending in a message box and false. UploadFiles
                    // skips null values instead.
                    foreach (var pair in file.MetaData)
                    {
                        request.Metadata.Add(pair.Key.ToString(), pair.Value.ToString());
                    }

                    _amazonS3Client.PutObject(request);

                    return true;
                }
                catch (AmazonS3Exception amazonS3Exception)
                {
                    if (amazonS3Exception.ErrorCode != null &&
                        (amazonS3Exception.ErrorCode.Equals("InvalidAccessKeyId") ||
                        amazonS3Exception.ErrorCode.Equals("InvalidSecurity")))
                    {
                        MessageBox.Show("Please check the provided AWS Credentials. If you haven't signed up for Amazon S3, please visit http://aws.amazon.com/s3");
                    }
                    else
                    {
                        MessageBox.Show(string.Format("An error occurred with the message '{0}' when uploading an object", amazonS3Exception.Message));
                    }
                }
                catch (Exception exception)
                {
                    MessageBox.Show(string.Format("An error occurred with the message '{0}' when uploading an object", exception.Message));
                }
                // Reached only after one of the catch blocks has shown its message.
                return false;
            }
        }
        /// <summary>
        /// Upload several files to the bucket
        /// </summary>
        /// <param name="files"></param>
        /// <returns></returns>
        public override bool UploadFiles(List<UploadFile> files)
        {
            // A null list fails. An empty list succeeds without any request, once the client has
            // been built.
            if (files == null)
            {
                return false;
            }

            _amazonS3Client = new AmazonS3Client(Credentials, GetConfig());
            using (_amazonS3Client)
            {
                try
                {
                    // Uploads one object per file, in list order. The first failure stops the loop
                    // and returns false, leaving earlier objects already uploaded.
                    foreach (var file in files)
                    {
                        PutObjectRequest request = new PutObjectRequest()
                        {
                            BucketName = this.CloudBucketName,
                            Key = file.Key,
                            FilePath = file.Path,
                            ContentType = file.Type
                        };

                        foreach (var pair in file.MetaData)
                        {
                            // Null values are left out, so template fields that were never filled
                            // simply produce no metadata entry.
                            if (pair.Value != null)
                            {
                                request.Metadata.Add(pair.Key.ToString(), pair.Value.ToString());
                            }
                        }

                        _amazonS3Client.PutObject(request);
                    }

                    return true;
                }
                catch (AmazonS3Exception amazonS3Exception)
                {
                    if (amazonS3Exception.ErrorCode != null &&
                        (amazonS3Exception.ErrorCode.Equals("InvalidAccessKeyId") ||
                        amazonS3Exception.ErrorCode.Equals("InvalidSecurity")))
                    {
                        MessageBox.Show("Please check the provided AWS Credentials. If you haven't signed up for Amazon S3, please visit http://aws.amazon.com/s3");
                    }
                    else
                    {
                        MessageBox.Show(string.Format("An error occurred with the message '{0}' when uploading an object", amazonS3Exception.Message));
                    }
                }
                catch (Exception exception)
                {
                    MessageBox.Show(string.Format("An error occurred with the message '{0}' when uploading an object", exception.Message));
                }
                return false;
            }
        }

        /// <summary>
        /// Delete a file from the bucket
        /// </summary>
        /// <param name="key"></param>
        public override bool DeleteFile(string key)
        {
            // An empty key fails before any client is built.
            if (string.IsNullOrEmpty(key))
            {
                return false;
            }

            _amazonS3Client = new AmazonS3Client(Credentials, GetConfig());
            using (_amazonS3Client)
            {
                try
                {
                    DeleteObjectRequest deleteObjectRequest = new DeleteObjectRequest
                    {
                        BucketName = this.CloudBucketName,
                        Key = key
                    };

                    // The response is not inspected; the result is true whenever the call does not
                    // throw.
                    _amazonS3Client.DeleteObject(deleteObjectRequest);
                    return true;
                }
                catch (AmazonS3Exception amazonS3Exception)
                {
                    if (amazonS3Exception.ErrorCode != null &&
                        (amazonS3Exception.ErrorCode.Equals("InvalidAccessKeyId") ||
                        amazonS3Exception.ErrorCode.Equals("InvalidSecurity")))
                    {
                        MessageBox.Show("Please check the provided AWS Credentials. If you haven't signed up for Amazon S3, please visit http://aws.amazon.com/s3");
                    }
                    else
                    {
                        MessageBox.Show(string.Format("An error occurred with the message '{0}' when deleting an object", amazonS3Exception.Message));
                    }
                }
                catch (Exception exception)
                {
                    MessageBox.Show(string.Format("An error occurred with the message '{0}' when deleting an object", exception.Message));
                }

                return false;
            }
        }
        /// <summary>
        /// Delete several files from the bucket
        /// </summary>
        /// <param name="keys"></param>
        public override bool DeleteFiles(List<string> keys)
        {
            // A null or empty list fails before any client is built.
            if (keys == null || keys.Count == 0)
            {
                return false;
            }

            _amazonS3Client = new AmazonS3Client(Credentials, GetConfig());
            using (_amazonS3Client)
            {
                try
                {
                    // Each key gets its own DeleteObject call, in list order. The first exception
                    // stops the loop, so keys before it are already deleted and the rest are left.
                    foreach (string key in keys)
                    {
                        DeleteObjectRequest deleteObjectRequest = new DeleteObjectRequest
                        {
                            BucketName = this.CloudBucketName,
                            Key = key
                        };

                        _amazonS3Client.DeleteObject(deleteObjectRequest);
                    }
                    return true;
                }
                catch (AmazonS3Exception amazonS3Exception)
                {
                    if (amazonS3Exception.ErrorCode != null &&
                        (amazonS3Exception.ErrorCode.Equals("InvalidAccessKeyId") ||
                        amazonS3Exception.ErrorCode.Equals("InvalidSecurity")))
                    {
                        MessageBox.Show("Please check the provided AWS Credentials. If you haven't signed up for Amazon S3, please visit http://aws.amazon.com/s3");
                    }
                    else
                    {
                        MessageBox.Show(string.Format("An error occurred with the message '{0}' when deleting an object", amazonS3Exception.Message));
                    }
                }
                catch (Exception exception)
                {
                    MessageBox.Show(string.Format("An error occurred with the message '{0}' when deleting an object", exception.Message));
                }
                return false;
            }
        }        
        // Template Methods
       /// <summary>
       /// Upload a template file together with its image
       /// </summary>
       /// <param name="template"></param>
       /// <param name="filePath"></param>
       /// <returns></returns>
        public override bool UploadTemplate(TPDotNetDll.Templates.Template template, string filePath)
        {
            // Needs a template and an existing local file at filePath. File.Exists returns false
            // for a directory or an empty string, so those fail here.
            if (template == null || !File.Exists(filePath))
            {
                return false;
            }

            // A name with any character from InvalidCharactorList prompts the user. OK renames the
            // template in place, and Cancel aborts the upload with false.
            if (!this.IsCloudDriveValidCharactors(template.Name))
            {
                // Each forbidden character becomes an underscore, so Sales#Q1 becomes Sales_Q1.
                string replacedName = this.ReplaceInvalidCharactors(template.Name);
                string message = "Your Template \"" + template.Name + "\" Contains invalid charactors. They will be replaced with underscore symbol like this.";
                message += Environment.NewLine;
                message += "\"" + template.Name + "\" ==> \"" + replacedName + "\"";
                message += Environment.NewLine;
                message += "Choose OK to accept the change or Cancel to quit.";
                string title = "Invalid Charactors";

                if (MessageBox.Show(message, title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK)
                {
                    string orignalName = template.Name;
                    // The template object itself is changed, so the caller sees the new Name and
                    // Value even if the upload later fails.
                    template.Name = replacedName;
                    template.Value = replacedName + TemplateGlobals.TemplateExtension;
                    //Update Description within Template
                    template.Description = template.Description == null ? null : template.Description.Replace(orignalName, replacedName);
                }
                else
                {
                    return false;
                }
            }

            // The template file is added before its image, so a failed template upload stops
            // UploadFiles before the image is sent.
            List<UploadFile> uploadFiles = new List<UploadFile>();
            //Template File
            UploadFile templateFile = new UploadFile
            {
                Key = template.Name + TemplateGlobals.TemplateExtension,
                Path = filePath,
                Type = "application/octet-stream",
                MetaData = new Dictionary<object, object>
                {
                    { MetaDataDefinition.Title, template.Title},
                    { MetaDataDefinition.Subject, template.Subject},
                    { MetaDataDefinition.Author, template.Author},
                    { MetaDataDefinition.Manager, template.Manager},
                    { MetaDataDefinition.Company, template.Company},
                    { MetaDataDefinition.Category, template.Category},
                    { MetaDataDefinition.Keywords, template.Keywords},
                    { MetaDataDefinition.Description, template.Description}
                }
            };
            //Image File
            string tempFilePath = Path.GetTempFileName();
            // Path.GetTempFileName has already created an empty file at that path. Save overwrites
            // it with the preview image, which is then uploaded with content type image/png.
            template.Image.Save(tempFilePath);
            UploadFile imageFile = new UploadFile
            {
                Key = template.Name + TemplateGlobals.ImageExtension,
                Path = tempFilePath,
                Type = "image/png",
            };

            uploadFiles.Add(templateFile);
            uploadFiles.Add(imageFile);

            // Metadata entries for unset template fields hold null, and UploadFiles drops them.
            bool success = this.UploadFiles(uploadFiles);
            // The temporary image file is deleted once UploadFiles returns, whether or not the
            // upload succeeded.
            File.Delete(tempFilePath);
            return success;
        }
        /// <summary>
        /// Delete a template file together with its image
        /// </summary>
        /// <param name="template"></param>
        /// <returns></returns>
        public override bool DeleteTemplate(TPDotNetDll.Templates.Template template)
        {
            if (template == null)
            {
                return false;
            }

            // Both keys are rebuilt from Name plus the two extensions, matching how UploadTemplate
            // names them. The template file is deleted before its image, so a failure on the first
            // leaves the image in place.
            List<string> keys = new List<string>
            {
                template.Name + TemplateGlobals.TemplateExtension,
                template.Name + TemplateGlobals.ImageExtension
            };

            return this.DeleteFiles(keys);
        }
        public override string ReplaceInvalidCharactors(string sourceString)
        {
            // Null or empty input is returned unchanged.
            if (string.IsNullOrEmpty(sourceString))
            {
                return sourceString;
            }

            // Maps each character on its own, so the length never changes: a&b:c gives a_b_c.
            // Underscore is not in the list, so the result always passes
            // IsCloudDriveValidCharactors.
            return new string(sourceString.Select(c => this.InvalidCharactorList.Contains(c) ? '_' : c).ToArray());
        }

        //Supporting methods
        public override bool IsCloudDriveValidCharactors(string sourceString)
        {
            // Null or empty names count as valid.
            if (string.IsNullOrEmpty(sourceString))
            {
                return true;
            }
            char[] chars = this.InvalidCharactorList.ToArray();
            // IndexOfAny returns the first position holding any listed character, or -1 when none
            // is present; for a#b it returns 1.
            int index = sourceString.IndexOfAny(chars);
            if (index == -1)//-1 means they're free
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// Converts a system name such as us-east-1 into the SDK region object that
        /// CreateBucketToConfigDict puts into the bucket's config.
        /// </summary>
        private RegionEndpoint GetRegionEndPoint(string regionSystemName)
        {            
            return Amazon.RegionEndpoint.GetBySystemName(regionSystemName);
        }
        /// <summary>
        /// Reads every page of the listing with the current client.
        /// </summary>
        private List<S3Object> ListAllObjects(ListObjectsRequest request)
        {
            // Must run while _amazonS3Client holds a live client, that is, inside one of the using
            // blocks above. The request's Marker is changed in place, so the caller's request ends
            // pointing past the last page read.
            List<S3Object> objects = new List<S3Object>();
            ListObjectsResponse response;
            do
            {
                response = _amazonS3Client.ListObjects(request);
                objects.AddRange(response.S3Objects);
                // An empty page ends the loop at once, since Last() below would throw on an empty
                // list.
                if (response.S3Objects.Count == 0)
                {
                    break;
                }
                // S3 returns NextMarker only when the request uses a delimiter, so without one the
                // last key of the page serves as the marker. For example, 2,500 keys at the
                // default 1,000 per page take three calls, resuming after the 1,000th and then the
                // 2,000th key.
                request.Marker = string.IsNullOrEmpty(response.NextMarker) ? response.S3Objects.Last().Key : response.NextMarker;
            } while (response.IsTruncated);
            return objects;
        }
    }
}
