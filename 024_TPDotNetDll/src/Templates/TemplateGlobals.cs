/*
 * Shared constants, static cloud state and helpers for reading template packages.
 * ParseTemplateFromFile opens a template file as a zip archive and reads its core and app property
 * parts into a Template. It then loads the thumbnail or a default image, and fills the cost-object
 * tree from a JSON entry or, failing that, from the project XML entry. Failures inside the archive
 * are logged to a file in the application's data folder and produce a null result. The cloud drive
 * and cloud template list are plain static properties that callers set, and
 * GetCloudTemplateByTitle searches that list.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Xml;

namespace TPDotNetDll.Templates
{
    /// <summary>
    /// All Common values for Templates
    /// </summary>
    public static class TemplateGlobals
    {
        public enum TEMPLATES_TYPE { FEATURED, PERSONAL };
        public enum TEMPLATE_TYPE { DOWNLOADED, USERCREATE, BLANK, ONLINE, CATEGORY_SUMMARY, MONTECARLO, INTERNAL, FEATURED, COMMON, CLOUD_TEMPLATE }

        public static string TemplateExtension = ".tpprt";
        public static string ImageExtension = ".png";
        public static string DocProps = "docProps";
        public static string CoreXML = "core.xml";
        public static string AppXML = "app.xml";
        public static string ImageFileName = "Thumbnail";
        public static string coTreeFileName = "ProjectCOTree.json";
        public static string projectFileName = "XMLProject.xml";
        public static string UnCategorized = "UnCategorized";
        public static string TemplatesIndexFile = "templatesIndexFile";//for saving Dataset to db, db table name
        public static string TemplatesIndexFileExtension = ".xml";
        public static string ImageCacheFolderName = "ImageCache";//template images smaller than 10kb is stored in cache

        public static char SPLIT_SEPARATOR = ';';

        /// <summary>
        /// Static state shared by every caller in the process; GetCloudTemplateByTitle returns null
        /// until TemplatesOnCloud is assigned.
        /// </summary>
        private static TPDotNetDll.Cloud.BaseCloudDrive _cloudDrive;
        private static List<Template> _templatesOnCloud;

        public static TPDotNetDll.Cloud.BaseCloudDrive CloudDrive
        {
            get { return _cloudDrive; }
            set { _cloudDrive = value; }
        }
        public static List<Template> TemplatesOnCloud
        {
            get { return _templatesOnCloud; }
            set { _templatesOnCloud = value; }
        }
        public static Template ParseTemplateFromFile(string fileName)
        {
            // This check runs before the try block, so a missing file, or an extension other than
            // exactly '.tpprt' (case-sensitive), throws to the caller instead of being logged.
            if (!File.Exists(fileName) || Path.GetExtension(fileName) != TemplateExtension)
            {
                throw new Exception("File named: '" + fileName + "' does not exist.");
            }
            Template t = new Template();
            t.LocalPath = fileName;
            FileInfo fi = new FileInfo(fileName);
            // Size is stored in whole kilobytes, rounded by GetFileSize.
            t.Size = GetFileSize(fi.Length);
            t.LastUsedTime = fi.LastWriteTime;

            try
            {
                using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read))
                {
                    using (ZipArchive archive = new ZipArchive(fs, ZipArchiveMode.Read))
                    {
                        string coreentry = DocProps + "/" + CoreXML;
                        ZipArchiveEntry ziep = archive.GetEntry(coreentry);
                        // Entry names are tried with '/' first and '\' second, since an archive
                        // may store either separator. The core and app parts are required and
                        // throw when neither form exists.
                        if (ziep == null)
                        {
                            coreentry = DocProps + "\\" + CoreXML;
                            ziep = archive.GetEntry(coreentry);
                            if (ziep == null)
                            {
                                throw new Exception("Can't get CoreEntry");
                            }
                        }
                        string appentry = DocProps + "/" + AppXML;
                        ZipArchiveEntry apzip = archive.GetEntry(appentry);
                        if (apzip == null)
                        {
                            appentry = DocProps + "\\" + AppXML;
                            apzip = archive.GetEntry(appentry);
                            if (apzip == null)
                            {
                                throw new Exception("Can't get AppEntry");
                            }
                        }
                        // The thumbnail is optional; when neither name exists, the default
                        // template image is used below.
                        string ipath = DocProps + "/" + ImageFileName + ImageExtension;
                        ZipArchiveEntry izip = archive.GetEntry(ipath);
                        if (izip == null)
                        {
                            ipath = DocProps + "\\" + ImageFileName + ImageExtension;
                            izip = archive.GetEntry(ipath);
                        }

                        using (XmlReader xr = XmlReader.Create(ziep.Open()))
                        {
                            ReadTemplateCoreInfo(xr, t, Path.GetFileNameWithoutExtension(fileName));
                        }
                        using (XmlTextReader xr = new XmlTextReader(apzip.Open()))
                        {
                            // Namespaces are turned off so ReadTemplateAppInfo can select
                            // 'Properties' and its children by plain name; DTDs are refused and no
                            // external resolver is used.
                            xr.Namespaces = false;
                            xr.DtdProcessing = DtdProcessing.Prohibit;
                            xr.XmlResolver = null;
                            ReadTemplateAppInfo(xr, t);
                        }

                        if (izip == null)
                        {
                            t.Image = TPDotNetDll.Properties.Resources.defaultTemplate;
                        }
                        else
                        {
                            using (Stream zs = izip.Open())
                            {
                                // The entry stream cannot seek, so the image bytes are first
                                // copied into a memory stream. That stream is left open because an
                                // image loaded from a stream needs it for as long as the image is
                                // in use.
                                MemoryStream ms = new MemoryStream();
                                zs.CopyTo(ms);
                                ms.Position = 0;
                                t.Image = System.Drawing.Image.FromStream(ms);
                            }

                        }

                        // The cost-object tree comes from the JSON entry at the archive root. If
                        // that entry is absent, the project XML is parsed instead; with neither,
                        // the tree is left as the new Template had it.
                        ZipArchiveEntry ce = archive.GetEntry(coTreeFileName);
                        if (ce!=null){
                            StreamReader coReader = new StreamReader(ce.Open());
                            t.FillCOTreeFromJsonStream(coReader);
                            coReader.Close();
                        }else{ //emergency. for old templates without coTreeFileName file
                            ZipArchiveEntry ze = archive.GetEntry(projectFileName);
                            if (ze!=null){
                                StreamReader coReader = new StreamReader(ze.Open());
                                t.FillCOTreeFromXMLStream(coReader);
                                coReader.Close();
                            }
                        }
                    }
                }
                return t;
            }
            catch (Exception ex)
            {
                // Any failure after the existence check lands here. A text with the time, file
                // name and message is written to templates.log in the application data folder,
                // replacing earlier content, and null is returned.
                ApplicationInfo pa = new ApplicationInfo(Assembly.GetExecutingAssembly());
                string appDP = pa.GetApplicationInAppDataPath();
                string noti = DateTime.Now.ToString() + Environment.NewLine;
                noti += "Can not open file: " + fileName + Environment.NewLine;
                noti += "Reason: " + ex.Message;
                File.WriteAllText(Path.Combine(appDP, "templates.log"), noti);
                return null;
            }
        }

        private static void ReadTemplateCoreInfo(XmlReader xmlReader, Template template, string fileName)
        {
            XmlDocument xd = new XmlDocument();
            xd.Load(xmlReader);
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(xd.NameTable);
            nsmgr.AddNamespace("xsi", "http://www.w3.org/2001/XMLSchema-instance");
            nsmgr.AddNamespace("dcmitype", "http://purl.org/dc/dcmitype/");
            nsmgr.AddNamespace("dcterms", "http://purl.org/dc/terms/");
            nsmgr.AddNamespace("dc", "http://purl.org/dc/elements/1.1/");
            nsmgr.AddNamespace("cp", "http://schemas.openxmlformats.org/package/2006/metadata/core-properties");

            XmlNode node = xd.SelectSingleNode("cp:coreProperties", nsmgr);
            // Name comes from the file name, not from the XML, and Value is that name plus the
            // template extension; a missing title falls back to the name.
            template.Name = fileName.Trim(); // adding trim here because some sys could exceed MAX_PATH
            template.Value = template.Name + TemplateExtension;
            XmlNode xn = node.SelectSingleNode("dc:title", nsmgr);
            if (xn != null)
            {
                template.Title = AdjustString(xn.InnerText);
            }
            else
            {
                template.Title = AdjustString(template.Name);
            }
            XmlNode xns = node.SelectSingleNode("dc:subject", nsmgr);
            if (xns != null)
            {
                template.Subject = AdjustString(xns.InnerText);
            }
            XmlNode xnc = node.SelectSingleNode("dc:creator", nsmgr);
            if (xnc != null)
            {
                template.Author = AdjustString(xnc.InnerText);
            }
            XmlNode xnt = node.SelectSingleNode("cp:category", nsmgr);
            if (xnt != null)
            {
                template.Category = AdjustString(xnt.InnerText);
            }
            XmlNode xnk = node.SelectSingleNode("cp:keywords", nsmgr);
            if (xnk != null)
            {
                template.Keywords = AdjustString(xnk.InnerText);
            }
            XmlNode xnd = node.SelectSingleNode("dc:description", nsmgr);
            if (xnd != null)
            {
                template.Description = AdjustString(xnd.InnerText);
            }
            XmlNode xnv = node.SelectSingleNode("cp:revision", nsmgr);
            if (xnv != null)
            {
                // The revision must be an integer in invariant format; anything else throws, and
                // ParseTemplateFromFile catches this and reports a null template.
                template.Version = Convert.ToInt32(AdjustString(xnv.InnerText), System.Globalization.CultureInfo.InvariantCulture);
            }
        }

        //this is to read AppVersion. For templates including properties elements not in core.xml
        private static void ReadTemplateAppInfo(XmlReader xmlReader, Template template)
        {
            XmlDocument xd = new XmlDocument();
            xd.Load(xmlReader);
            XmlNode root = xd.SelectSingleNode("Properties");
            XmlNode xna = root.SelectSingleNode("AppVersion");
            if (xna != null)
            {
                string ver = AdjustString(xna.InnerText);
                // A bare '16.0' is widened to a fixed four-part version string; any other value is
                // kept as read, trimmed.
                if (ver == "16.0")
                {
                    ver = "16.0.6068.1";
                }
                template.AppVersion = ver;
            }
            XmlNode xnm =root.SelectSingleNode("Manager");
            if (xnm != null)
            {
                template.Manager = AdjustString(xnm.InnerText);
            }
            XmlNode xnc = root.SelectSingleNode("Company");
            if (xnc != null)
            {
                template.Company = AdjustString(xnc.InnerText);
            }
        }

        //helper to nodes' innertext: avoid values with leading and/or trailing whitespaces
        private static string AdjustString(string src)
        {
            // Null and empty pass through unchanged, so callers may store null; everything else is
            // trimmed at both ends.
            if (string.IsNullOrEmpty(src))
            {
                return src;
            }
            else
            {
                return src.Trim();
            }
        }

        public static Template GetCloudTemplateByTitle(string title)
        {
            if (string.IsNullOrEmpty(title) || _templatesOnCloud == null || _templatesOnCloud.Count == 0)
            {
                return null;
            }

            // Exact, case-sensitive match on Title; when titles repeat, the first match wins.
            return _templatesOnCloud.FirstOrDefault(x => x.Title == title);
        }

        public static bool ListContains(List<string> source, string toCheck, StringComparison comp)
        {
            // False when the list or the value is null; otherwise true if any entry equals the
            // value under the given comparison, for example OrdinalIgnoreCase for a case-blind
            // check.
            return source != null && toCheck != null && source.Any(s => s.Equals(toCheck, comp));
        }

        public static long GetFileSize(double sizeInByte)
        {
            // Math.Round rounds halves to even: 1536 bytes is 1.5 KB and gives 2, 2560 bytes is
            // 2.5 KB and also gives 2, and 511 bytes gives 0.
            double kb = sizeInByte / 1024.0;
            long kbs = (long)Math.Round(kb, 0);
            return kbs;
        }
    }
}
