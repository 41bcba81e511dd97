/*
 * Loads template lists either from a local XML index file or from cloud storage listings, and
 * keeps a local folder of preview images in step with the template versions. GetTemplates reads
 * each Template element through Template.FromXML, filters by app version, and deletes cached
 * images that are stale or orphaned. It then downloads missing images through CloudDrive and loads
 * each one into memory. ListTemplate builds templates from cloud object metadata filtered by
 * category and keywords. DownloadTemplate fetches a template file, and ModifyTemplateForCOTree
 * fills a template's cost-object tree from the downloaded zip package.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using TPDotNetDll.Cloud;
using TPDotNetDll.Properties;
using static TPDotNetDll.Templates.TemplateGlobals;

namespace TPDotNetDll.Templates
{
    public class TemplatesEngine
    {
        /// <summary>
        /// Passing this as appVersion to GetTemplates keeps every indexed template and leaves its
        /// Type and Value as FromXML set them.
        /// </summary>
        public const string NO_CHECK = "NO_CHECK";

        /// <summary>
        /// Returns an empty list when either path is empty, the index file is absent, or the file
        /// holds no templates. Otherwise the list holds only templates whose stored app version is
        /// no newer than appVersion, each with an image or the default one.
        /// </summary>
        public static List<Template> GetTemplates(string templatesIndexFile, string appVersion, string imageCacheFolderPath)
        {
            List<Template> templates = new List<Template>();
            if (string.IsNullOrEmpty(templatesIndexFile) || string.IsNullOrEmpty(imageCacheFolderPath))
            {
                return templates;
            }
            if (!File.Exists(templatesIndexFile))
            {
                return templates;
            }
            if (!File.Exists(imageCacheFolderPath))
            {
                Directory.CreateDirectory(imageCacheFolderPath);
            }

            // FromXML consumes each Template element through its end tag, so this loop continues
            // with the next element.
            using (XmlReader reader = XmlReader.Create(templatesIndexFile))
            {
                reader.MoveToContent();
                while (reader.Read())
                {
                    if (reader.NodeType == XmlNodeType.Element && reader.Name == "Template")
                    {
                        Template temp = new Template();
                        temp.FromXML(reader);
                        if (appVersion != NO_CHECK)
                        {
                            temp.Type = TEMPLATE_TYPE.ONLINE;
                            temp.Value = temp.Name + TemplateExtension;
                            if (CheckCloudTemplateAppVersion(appVersion, temp.AppVersion))
                            {
                                templates.Add(temp);
                            }
                        }
                        else
                        {
                            templates.Add(temp);
                        }
                    }
                }
            }
            if (templates.Count == 0) return templates;

            // Cached images are named by template name and version plus the image extension. An
            // empty folder means every template's image is queued for download. Otherwise only
            // templates with no cached image, or with one of another version, are queued, and the
            // stale versions are deleted.
            List<string> localImageFiles = Directory.GetFiles(imageCacheFolderPath, "*.png", SearchOption.TopDirectoryOnly).ToList();
            Dictionary<string, string> imageFilesOnCloud_localPath_dict = new Dictionary<string, string>();
            if (localImageFiles.Count == 0)    // local image file does not exist, download all images
            {
                foreach (Template template in templates)
                {
                    string fileKey = GetImageFileKey(template.Name);
                    string destination = GetImageFileDestination(imageCacheFolderPath, template.Name, template.Version);
                    imageFilesOnCloud_localPath_dict.Add(fileKey, destination);
                }
            }
            else
            {
                List<string> localImagesToDelete = new List<string>();
                Dictionary<string, int> localImageFiles_name_version_dict = GetLocalImageFilesNameVersionDict(imageCacheFolderPath);
                foreach (Template t in templates)
                {
                    string fileKey = GetImageFileKey(t.Name);
                    string destination = GetImageFileDestination(imageCacheFolderPath, t.Name, t.Version);
                    if (localImageFiles_name_version_dict.ContainsKey(t.Name))  // file exists, but version may differ
                    {
                        // Example: the cache holds Budget.2 and the index lists Budget version 3.
                        // Budget.2 is deleted, and the version-3 image is queued under the cloud
                        // key Budget plus the extension.
                        if (localImageFiles_name_version_dict[t.Name] != t.Version)
                        {
                            string localImageToDelete = GetImageFileDestination(imageCacheFolderPath, t.Name, localImageFiles_name_version_dict[t.Name]);
                            localImagesToDelete.Add(localImageToDelete);
                            imageFilesOnCloud_localPath_dict.Add(fileKey, destination);
                        }
                    }
                    else
                    {
                        imageFilesOnCloud_localPath_dict.Add(fileKey, destination);  // file does not exist, download this image
                    }
                }
                foreach (var pair in localImageFiles_name_version_dict)
                {
                    // Cached images whose name no longer appears in the template list are removed.
                    if (templates.Find(x => (x.Name == pair.Key)) == null)  // name does not exist, delete this old image
                    {
                        string localImageToDelete = GetImageFileDestination(imageCacheFolderPath, pair.Key, pair.Value);
                        localImagesToDelete.Add(localImageToDelete);
                    }
                }
                DeleteLocalImageFiles(localImagesToDelete);
            }
            // Downloads every queued cloud key to its mapped local path in one call.
            CloudDrive.GetFiles(imageFilesOnCloud_localPath_dict);

            // Find image from local
            foreach (Template template in templates)
            {
                string imageFilePath = GetImageFileDestination(imageCacheFolderPath, template.Name, template.Version);
                if (File.Exists(imageFilePath))
                {
                    try
                    {
                        // The image is copied and the bitmap loaded from the file is disposed, so
                        // GDI+ does not hold the cache file open and it can later be deleted or
                        // replaced.
                        using (Bitmap bitmap = new Bitmap(imageFilePath))
                        {
                            template.Image = new Bitmap(bitmap);
                        }
                    }
                    catch
                    {
                        // An unreadable file is deleted and fetched again, but this template gets
                        // no image in this call.
                        string fileKey = GetImageFileKey(template.Name);
                        string destination = GetImageFileDestination(imageCacheFolderPath, template.Name, template.Version);
                        File.Delete(imageFilePath);
                        CloudDrive.GetFile(fileKey, destination);
                    }
                }
                else
                {
                    // With no cached file, e.g. after a failed download, the built-in default
                    // image is used.
                    template.Image = Resources.defaultTemplate;
                }
            }
            return templates;
        }

        private static void DeleteLocalImageFiles(List<string> imageFilesToDelete)
        {
            if (imageFilesToDelete == null) return;
            foreach (string filePath in imageFilesToDelete)
            {
                File.Delete(filePath);
            }
        }

        /// <summary>
        /// Maps each template name to the version parsed from its cached file name after the last
        /// dot, e.g. 'My.Plan.4' gives 'My.Plan' → 4. Files whose suffix is not an integer are
        /// skipped, and a missing folder gives an empty map.
        /// </summary>
        private static Dictionary<string, int> GetLocalImageFilesNameVersionDict(string imageCacheFolderPath)
        {
            Dictionary<string, int> localImageFiles_name_version_dict = new Dictionary<string, int>();
            if (string.IsNullOrEmpty(imageCacheFolderPath) || !Directory.Exists(imageCacheFolderPath))
            {
                return localImageFiles_name_version_dict;
            }

            List<string> localImageFiles = Directory.GetFiles(imageCacheFolderPath, "*.png", SearchOption.TopDirectoryOnly).ToList();
            foreach (string localFile in localImageFiles)
            {
                var nameWithVersion = Path.GetFileNameWithoutExtension(localFile);
                int index = nameWithVersion.LastIndexOf('.');
                string name = nameWithVersion.Substring(0, index);
                int version;
                if (Int32.TryParse(nameWithVersion.Substring(index + 1, nameWithVersion.Length-index-1), out version))
                {
                    localImageFiles_name_version_dict.Add(name, version);
                }

            }
            return localImageFiles_name_version_dict;
        }

        private static string GetImageFileKey(string templateName)
        {
            if (string.IsNullOrEmpty(templateName))
            {
                return "";
            }
            return templateName + ImageExtension;
        }

        private static string GetImageFileDestination(string imageCacheFolderPath, string templateName, int templateVersion)
        {
            if (string.IsNullOrEmpty(imageCacheFolderPath) || string.IsNullOrEmpty(templateName))
            {
                return "";
            }
            // Example: the cache folder, name Budget and version 3 give Budget.3 followed by
            // ImageExtension inside that folder.
            return Path.Combine(imageCacheFolderPath, templateName + "." + templateVersion.ToString() + ImageExtension);
        }

        private static bool CheckCloudTemplateAppVersion(string appVersion, string appVersionOnCloud)
        {
            if (string.IsNullOrEmpty(appVersion) || string.IsNullOrEmpty(appVersionOnCloud))
            {
                return false;
            }
            List<string> appVersionNumbers = appVersion.Split('.').ToList();
            List<string> cloudAppVersionNumbers = appVersionOnCloud.Split('.').ToList();
            if (appVersionNumbers.Count != 4 || cloudAppVersionNumbers.Count != 4)
            {
                return false;
            }
            for (int i = 0; i < appVersionNumbers.Count; ++i)
            {
                int localAppVersionNumber = Convert.ToInt32(appVersionNumbers[i]);
                int cloudAppVersionNumber = Convert.ToInt32(cloudAppVersionNumbers[i]);
                if (localAppVersionNumber > cloudAppVersionNumber)
                {
                    return true;
                }
                else if (localAppVersionNumber < cloudAppVersionNumber)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Fetches the file named by template.Value to dest. On success it records the path and
        /// stamps the template and the file's last-write time with the same moment, so the file
        /// time and LastUsedTime agree.
        /// </summary>
        public static bool DownloadTemplate(Template template, string dest)
        {
            bool success = CloudDrive.GetFile(template.Value, dest);
            if (success)
            {
                template.LocalPath = dest;
                template.LastUsedTime = DateTime.Now;
                File.SetLastWriteTime(dest, template.LastUsedTime);
            }
            return success;
        }

        /// <summary>
        /// Returns null when the cloud listing is empty, but an empty list when objects exist and
        /// none match. With all set, the category is ignored; otherwise one of the object's
        /// category entries must match selection.Category, ignoring case. Then an empty keyword
        /// selection matches. Otherwise the selection must match one of the split keyword entries
        /// through ListContains, or appear anywhere in the object name, ignoring case.
        /// </summary>
        public static List<Template> ListTemplate(Selection selection, bool all)
        {
            List<TPDotNetDll.Cloud.CloudObject> cloudObjects = CloudDrive.ListBucketObjects(TemplateExtension, ImageExtension);
            if (cloudObjects == null || cloudObjects.Count == 0) return null;

            List<Template> templates = new List<Template>();
            foreach (var cloudObject in cloudObjects)
            {
                bool bFound = false;
                string category = cloudObject.GetMetaData("x-amz-meta-category");
                string keywords = cloudObject.GetMetaData("x-amz-meta-keywords");
                if (all)
                {
                    if (selection.Keywords.Length == 0)
                    {
                        bFound = true;
                    }
                    else if (ListContains(keywords.Split(new char[] {SPLIT_SEPARATOR}).ToList(), selection.Keywords, StringComparison.OrdinalIgnoreCase))
                    {
                                bFound = true;
                    }
                    else if (cloudObject.Name.IndexOf(selection.Keywords, StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        bFound = true;
                    }

                }
                else if (!string.IsNullOrEmpty(category) && ListContains(category.ToLower().Split(new char[] {SPLIT_SEPARATOR}).ToList(), selection.Category, StringComparison.OrdinalIgnoreCase))
                {
                        if (selection.Keywords.Length == 0)
                        {
                            bFound = true;
                        }
                        else if (ListContains(keywords.Split(new char[] {SPLIT_SEPARATOR}).ToList(), selection.Keywords, StringComparison.OrdinalIgnoreCase))
                        {
                                bFound = true;
                        }
                        else if (cloudObject.Name.IndexOf(selection.Keywords, StringComparison.OrdinalIgnoreCase) >= 0)
                        {
                            bFound = true;
                        }
                }

                if (bFound)
                {
                    Template template = GetTemplateContent(cloudObject);
                    templates.Add(template);
                }
            }
            return templates;
        }

        /// <summary>
        /// Maps the cloud object's name, path, size and x-amz-meta headers onto a new template of
        /// type DOWNLOADED. Value gets the object path, which DownloadTemplate later uses as the
        /// download key. The image is cloned, so the template owns its own copy.
        /// </summary>
        public static Template GetTemplateContent(CloudObject cloudObject)
        {
            Template template = new Template();
            template.Name = cloudObject.Name;
            template.Value = cloudObject.Path;
            template.Size = GetFileSize(cloudObject.FileByteSize);
            template.Type = TEMPLATE_TYPE.DOWNLOADED;
            template.Title = cloudObject.GetMetaData("x-amz-meta-title");
            template.Subject = cloudObject.GetMetaData("x-amz-meta-subject");
            template.Author = cloudObject.GetMetaData("x-amz-meta-author");
            template.Manager = cloudObject.GetMetaData("x-amz-meta-manager");
            template.Company = cloudObject.GetMetaData("x-amz-meta-company");
            template.Category = cloudObject.GetMetaData("x-amz-meta-category");
            template.Keywords = cloudObject.GetMetaData("x-amz-meta-keywords");
            template.Description = cloudObject.GetMetaData("x-amz-meta-description");
            if (cloudObject.Image != null)
            {
                template.Image = (Image)cloudObject.Image.Clone();
            }
            else
            {
                template.Image = Resources.defaultTemplate;
            }
            return template;
        }

        /// <summary>
        /// Requires an existing file whose extension is TemplateExtension, and throws before any
        /// zip work otherwise. Inside the package the JSON tree entry is preferred, and the project
        /// XML entry is used only when it is absent; with neither, the tree is left unchanged.
        /// Failures while reading are shown in a message box instead of reaching the caller.
        /// </summary>
        public static void ModifyTemplateForCOTree(string dest, ref Template template)
        {
            if (!File.Exists(dest) || Path.GetExtension(dest) != TemplateExtension)
            {
                throw new Exception("File named: '" + dest + "' does not exist.");
            }
            try
            {
                using (FileStream zipFile = new FileStream(dest, FileMode.Open, FileAccess.Read))
                {
                    using (ZipArchive zip = new ZipArchive(zipFile, ZipArchiveMode.Read))
                    {
                        ZipArchiveEntry entry = zip.GetEntry(coTreeFileName);
                        if (entry != null)
                        {
                            StreamReader streamReader = new StreamReader(entry.Open());
                            template.FillCOTreeFromJsonStream(streamReader);
                            streamReader.Close();
                        }
                        else
                        {
                            ZipArchiveEntry projectEntry = zip.GetEntry(projectFileName);
                            if (projectEntry != null)
                            {
                                StreamReader streamReader = new StreamReader(projectEntry.Open());
                                template.FillCOTreeFromXMLStream(streamReader);
                                streamReader.Close();
                            }
                        }
                    }
                }
            }
            catch (Exception err)
            {
                MessageBox.Show(err.Message);
            }
        }
    }
}
