using System.Collections.Generic;
using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Text;
using System.IO;
using System.Runtime.InteropServices;


namespace LaunchPadUtility
{
    /// <summary>
    /// This class handles the version 1.0 of the xml for MSPX to and from files, saving in memory, etc..
    /// </summary>
    public class GenXmlHandlerV1_0 : IGenXmlHandler
    {
        public void SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS(List<List<string>> data,
                                                                         string name,
                                                                         string targetPath,
                                                                         string xmlWithPBS,
                                                                         string appPath,
                                                                         string command,
                                                                         string fileName)
        {
            throw new System.NotSupportedException("SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS should not be called on older versions of the XMl schemas");
        }

        public SortedDictionary<Int32, System.Collections.Generic.List<System.String>> GetWBSMapFromMapFile(System.String fileName, System.String appPath)
        {
            string errorMessage = string.Empty;
            
            XMLSchemaV1_0.TPWbs curWbs = new XMLSchemaV1_0.TPWbs();

            if (!DeserializeAndValidateWbsXml(ref curWbs, fileName, out errorMessage, appPath))
            {
                throw new Exception(String.Format("Invalid XML: {0}", errorMessage));
            }

            SortedDictionary<Int32, System.Collections.Generic.List<System.String>> wbsMap = new SortedDictionary<Int32, System.Collections.Generic.List<System.String>>();
            
            if(curWbs.WbsMasterList == null)
            {
                throw new System.Exception("tpmap file does not contain a valid WBS");
            }

            if (curWbs.WbsMasterList.WbsElement == null)
            {
                throw new System.Exception("tpmap file does not contain a valid WBS");
            }

            foreach (XMLSchemaV1_0.TPWbsElement element in curWbs.WbsMasterList.WbsElement)
            {
                // Each top-level element adds its entries to the shared sorted map by reference,
                // keyed by Int32.
                TPWbsElementExtensionV1_0.GetWBSMapV1_0(element, ref wbsMap);
            }

            return wbsMap;
        }

        public string GetXmlFromFile(string fileName)
        {
            String inXml = string.Empty;

            using (StreamReader reader = new StreamReader(fileName))
            {
                inXml = reader.ReadToEnd();

                reader.Close();
            }

            return inXml;
        }

        public void UpdateXMLForLaunchTypeAndTargetPath(System.String inboundFileName,
                                                            System.String targetPath,
                                                            System.String appPath,
                                                            System.String outboundFileName)
        {
            string errorMessage = string.Empty;

            XMLSchemaV1_0.TPWbs curWbs = new XMLSchemaV1_0.TPWbs();

            if (!DeserializeAndValidateWbsXml(ref curWbs, inboundFileName, out errorMessage, appPath))
            {
                throw new Exception(String.Format("Invalid XML: {0}", errorMessage));
            }

            String oldName = curWbs.Name;
            
            // Adds a ~!~-delimited marker and the target path to the name. Each call appends again
            // and never strips an earlier marker.
            oldName = oldName + "~!~AutoLaunchMap~!~" + targetPath;

            curWbs.Name = oldName;

            XmlSerializer writer = new XmlSerializer(curWbs.GetType());

            // Overwrites the outbound file as UTF-8. The writer is not in a using block, so an
            // exception while serializing leaves the file open.
            StreamWriter curStream = new StreamWriter(outboundFileName, false, Encoding.UTF8);

            writer.Serialize(curStream, curWbs);

            curStream.Flush();

            curStream.Close();
        }

        public SortedDictionary<Guid, List<String>> GetWBSResultsFromMapFile(String fileName, String appPath)
        {
            // currently not supported for V1.0 Files
            return null;
        }


        public String GetTargetFileFromTPMap(String targetpath, String appPath)
        {
            // currently not supported for v1 Files
            return string.Empty;
        }

        public String GetLaunchType(String targetpath, String appPath)
        {
            // currently not supported for v1 Files
            return string.Empty;
        }

        public SortedDictionary<Guid, List<List<string>>> GetHoursByMonthPerWbsElement(string fileName, string appPath)
        {
            // currently not supported for v1 Files
            throw new NotSupportedException("GetHoursByMonthPerWbsElement not supported");
        }

        public SortedDictionary<Guid, int> GetWbsIdsInOrder(string fileName, string appPath)
        {
            // currently not supported for v1 Files
            throw new NotSupportedException("GetWbsIdsInOrder not supported");
        }

        /// <summary>
        /// If the file has a second line that does not already name TPWbsV1_0.xsd, writes a copy with
        /// TPWbs.xsd replaced by it and returns the copy's path; otherwise returns the original
        /// path. The first line, normally the XML declaration, is left out of the copy.
        /// </summary>
        private String FixBadXmlSchemaId(String fileName) 
        {
            // I know this is horrible, need this because of the regex incompatibility with c# and regex readerin xml.
            // This reads in the second line of the file, checks if its a bad schema id string, if it is, it writes to a temp file and returns the temp files name.
            // NOTE: If the word "TPWbs" ever occurs on the second line above the XML Schema, well file corruption can occurr.. sad fav and all that jazz.
            
            StreamReader reader = new StreamReader(fileName);

            reader.ReadLine();

            // A file with fewer than two lines gives null here and is read as it is.
            String line = reader.ReadLine();

            // check id line has proper xml schema number;
            if (line == null || line.Contains("TPWbsV1_0.xsd"))
            {
                reader.Close();

                return fileName;
            }

            // STORE THE FILE HERE
            String tempFilename = System.IO.Path.GetTempFileName();

            // fix schema and write it to a file and hand that bad boy back.
            line = line.Replace("TPWbs.xsd", "TPWbsV1_0.xsd");

            StreamWriter stream = new StreamWriter(tempFilename, false, Encoding.UTF8);

            stream.WriteLine(line);

            // write the rest of the file
            while (reader.Peek() >= 0)
            {
                stream.WriteLine(reader.ReadLine());
            }
            
            stream.Flush();

            stream.Close();

            reader.Close();

            return tempFilename;
        }

        /// <summary>
        /// Deserializes while validating against TPWbsV1_0.xsd from appPath. Warnings only make the
        /// result false with their message. The first schema error is rethrown after the temp copy
        /// is removed.
        /// </summary>
        private bool DeserializeAndValidateWbsXml(ref XMLSchemaV1_0.TPWbs curWbs, string inboundFileName, out string validateMessage, string appPath)
        {
            string errMessage = string.Empty;

            bool success = true;

            XmlSchemaSet schemaset = new XmlSchemaSet();

            String filePath = appPath + "TPWbsV1_0.xsd";

            schemaset.Add(null, filePath);

            String tempFilename = this.FixBadXmlSchemaId(inboundFileName);

            Exception firstException = null;

            // Validate XML with schema
            XmlReaderSettings settings = new XmlReaderSettings
            {
                Schemas = schemaset,
                ValidationType = ValidationType.Schema,
                ValidationFlags = XmlSchemaValidationFlags.ReportValidationWarnings | System.Xml.Schema.XmlSchemaValidationFlags.ProcessIdentityConstraints
            };

            // The handler keeps only the last message; for errors it holds the full exception
            // text.
            settings.ValidationEventHandler += (sender, args) =>
            {
                if (args.Severity == XmlSeverityType.Warning)
                {
                    success = false;
                    errMessage = args.Message;
                }
                else
                {
                    if (firstException == null)
                        firstException = args.Exception;
                    success = false;
                    errMessage = args.Exception.ToString();
                }
            };

            using (XmlReader reader = XmlReader.Create(tempFilename, settings))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(XMLSchemaV1_0.TPWbs));

                // A malformed document throws here before the temp file is deleted, leaving the
                // copy behind.
                curWbs = (XMLSchemaV1_0.TPWbs)serializer.Deserialize(reader);
            }

            // Only a copy made by FixBadXmlSchemaId is deleted; the caller's file is never
            // removed.
            if (tempFilename != inboundFileName)
            {
                File.Delete(tempFilename);
            }

            if (firstException != null)
            {
                throw firstException;
            }

            validateMessage = errMessage;

            return success;
        }
    }
}
