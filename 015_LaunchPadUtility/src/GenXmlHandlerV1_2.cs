/*
 * Handles tpmap files for the 1.2 WBS schema. Each file is checked against TPWbsV1_2.xsd in the
 * application folder while it is deserialized into XMLSchemaV1_2.TPWbs. Every read passes through
 * DeserializeAndValidateWbsXml, which calls FixBadXmlSchemaId first so that a file naming the old
 * schema is read from a corrected temporary copy, and then removes that copy. GetWBSMapFromMapFile
 * turns the element tree into an order-keyed map, and UpdateXMLForLaunchTypeAndTargetPath rewrites
 * the WBS with a tagged name. The remaining members throw NotSupportedException or hand back null
 * or empty strings.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace LaunchPadUtility
{
    public  class GenXmlHandlerV1_2 : IGenXmlHandler
    {
        public void SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS(
            List<List<string>> data,
            string name,
            string targetPath,
            string xmlWithPBS,
            string appPath,
            string command,
            string fileName)
        {
            throw new NotSupportedException("SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS should not be called on older versions of the XMl schemas");
        }

        /// <summary>
        /// The result pairs each element's Order with its trimmed Id, trimmed Name and UniqueId
        /// reformatted as a Guid. A warning-only validation failure is turned into an "Invalid XML"
        /// exception, and a schema error propagates as the validator's own exception.
        /// </summary>
        public SortedDictionary<int, List<string>> GetWBSMapFromMapFile(string fileName, string appPath)
        {
            string errMessage = string.Empty;
            XMLSchemaV1_2.TPWbs curWbs = new XMLSchemaV1_2.TPWbs();

            if (!DeserializeAndValidateWbsXml(ref curWbs, fileName, out errMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", errMessage));

            SortedDictionary<int, List<string>> data = new SortedDictionary<int, List<string>>();
            // Validation alone does not guarantee a master list or an element array, so their
            // absence is rejected here instead of producing an empty map.
            if (curWbs.WbsMasterList == null)
                throw new Exception("tpmap file does not contain a valid WBS");
            if (curWbs.WbsMasterList.WbsElement == null)
                throw new Exception("tpmap file does not contain a valid WBS");

            // The walk visits each top-level element and its subtree depth first, and throws as
            // soon as an Order value repeats.
            foreach (var q in curWbs.WbsMasterList.WbsElement)
                q.GetWBSMapV1_2(ref data);

            return data;
        }

        public string GetXmlFromFile(string fileName)
        {
            string xmlCommand = string.Empty;
            using (StreamReader sr = new StreamReader(fileName))
            {
                xmlCommand = sr.ReadToEnd();
                sr.Close();
            }
            return xmlCommand;
        }

        /// <summary>
        /// The inbound file is completely read and closed before the outbound writer opens, so the
        /// two names may be the same file.
        /// </summary>
        public void UpdateXMLForLaunchTypeAndTargetPath(
            string inboundFileName,
            string targetPath,
            string appPath,
            string outboundFileName)
        {
            string errMessage = string.Empty;
            XMLSchemaV1_2.TPWbs curWbs = new XMLSchemaV1_2.TPWbs();

            if (!DeserializeAndValidateWbsXml(ref curWbs, inboundFileName, out errMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", errMessage));

            string name = curWbs.Name;
            // For a Name of "Plan" and a targetPath of "Maps", the stored Name becomes
            // "Plan~!~AutoLaunchMap~!~Maps".
            name += "~!~AutoLaunchMap~!~" + targetPath;
            curWbs.Name = name;

            XmlSerializer x = new XmlSerializer(curWbs.GetType());
            StreamWriter xw = new StreamWriter(outboundFileName, false, Encoding.UTF8);
            x.Serialize(xw, curWbs);
            xw.Flush();
            xw.Close();
        }

        /// <summary>
        /// Not supported for this schema; the return value is null.
        /// </summary>
        public SortedDictionary<Guid, List<string>> GetWBSResultsFromMapFile(string fileName, string appPath)
        {
            return null;
        }

        public string GetTargetFileFromTPMap(string targetpath, string appPath)
        {
            return string.Empty;
        }

        public string GetLaunchType(string targetpath, string appPath)
        {
            return string.Empty;
        }

        public SortedDictionary<Guid, List<List<string>>> GetHoursByMonthPerWbsElement(string fileName, string appPath)
        {
            throw new NotSupportedException("GetHoursByMonthPerWbsElement not supported");
        }

        public SortedDictionary<Guid, int> GetWbsIdsInOrder(string fileName, string appPath)
        {
            throw new NotSupportedException("GetWbsIdsInOrder not supported");
        }

        /// <summary>
        /// Yields a file whose second line refers to TPWbsV1_2.xsd. That is the input when it
        /// already does; otherwise it is a fresh temporary copy that the caller is responsible for
        /// deleting.
        /// </summary>
        private string FixBadXmlSchemaId(string fileName)
        {
            // Assumes the schema reference is on the second line; a file with fewer than two lines
            // makes line null and is read as it is.
            StreamReader sr = new StreamReader(fileName);

            // line 1 xml tag, skipped.
            // line 2 schema tag that is wrong 
            sr.ReadLine();
            string line = sr.ReadLine();
            // The new name is tested rather than the old one because TPWbsV1_2.xsd does not
            // contain the text TPWbs.xsd, so files that are already corrected skip the copy.
            if (line == null || line.Contains("TPWbsV1_2.xsd"))
            {
                sr.Close();
                return fileName;
            }

            // body of the tpmap, use it
            string tempFilename = Path.GetTempFileName();
            line = line.Replace("TPWbs.xsd", "TPWbsV1_2.xsd");
            StreamWriter sw = new StreamWriter(tempFilename, false, Encoding.UTF8);
            sw.WriteLine(line);

            // Peek gives -1 once the stream is exhausted, which stops the copy.
            while (sr.Peek() >= 0)
                sw.WriteLine(sr.ReadLine());
            sw.Flush();
            sw.Close();
            sr.Close();

            return tempFilename;
        }

        /// <summary>
        /// Fills curWbs with the deserialized WBS. When only warnings occur, it returns false and
        /// puts the last warning in validateMessage. When any error occurs, it throws the first
        /// error's exception instead.
        /// </summary>
        private bool DeserializeAndValidateWbsXml(
            ref XMLSchemaV1_2.TPWbs curWbs,
            string inboundFileName,
            out string validateMessage,
            string appPath)
        {
            string errMessage = string.Empty;
            bool success = true;

            XmlSchemaSet xss = new XmlSchemaSet();
            // The schema path is plain concatenation, so appPath has to end with a directory
            // separator.
            string schemaPath = appPath + "TPWbsV1_2.xsd";
            xss.Add(null, schemaPath);
            // This has to run before XmlReader.Create, which opens whichever file name it returns.
            string tempFileName = FixBadXmlSchemaId(inboundFileName);
            Exception firstException = null;

            XmlReaderSettings settings = new XmlReaderSettings
            {
                Schemas = xss,
                ValidationType = ValidationType.Schema,
                ValidationFlags = XmlSchemaValidationFlags.ProcessIdentityConstraints
                                | XmlSchemaValidationFlags.ReportValidationWarnings
            };

            settings.ValidationEventHandler += (sender, args) =>
            {
                if (args.Severity == XmlSeverityType.Warning)
                {
                    success = false;
                    errMessage = args.Message;
                    return;
                }

                // The first error is saved for rethrowing, and each later event overwrites
                // errMessage.
                if (firstException == null)
                    firstException = args.Exception;

                success = false;
                errMessage = args.Exception.ToString();
            };

            // The serializer drives this validating reader, so every validation event has fired by
            // the time Deserialize returns.
            using (XmlReader r = XmlReader.Create(tempFileName, settings))
            {
                XmlSerializer x = new XmlSerializer(typeof(XMLSchemaV1_2.TPWbs));
                curWbs = (XMLSchemaV1_2.TPWbs)x.Deserialize(r);
            }

            if (tempFileName != inboundFileName)
                File.Delete(tempFileName);

            if (firstException != null)
                throw firstException;

            validateMessage = errMessage;
            return success;
        }
    }
}
