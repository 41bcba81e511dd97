using LaunchPadUtility.XMLSchemaV1_4;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace LaunchPadUtility
{
    public class GenXmlHandlerV1_4 : IGenXmlHandler
    {
        public void SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS(List<List<string>> data, string name, string targetPath, string xmlWithPBS, string appPath, string command,  string fileName)
        {

            XMLSchemaV1_4.TPWbs wbsDoc = new XMLSchemaV1_4.TPWbs();
            wbsDoc.Name = name;
            wbsDoc.Id = Guid.NewGuid().ToString();
            wbsDoc.LaunchType = TPWbsLaunchType.AutoLaunchMap;
            wbsDoc.TargetPath = targetPath;
            wbsDoc.Command = command;
            wbsDoc.CurrencySymbol = string.Empty;


            List<TPWbsElement> wbsElementsInFile = new List<TPWbsElement>();
            // Synthetic root at Order 0 and Indent -1, so the Indent 0 top rows become its
            // children; BuildTreeV1_4 and the single-element master list both start from it, so it
            // must stay first.
            wbsElementsInFile.Add(new TPWbsElement() {Name="WBS",Id="",UniqueId= Guid.Empty.ToString(),Order = 0,Indent = -1, IsParent=true, WbsElements=new TPWbsElements(), WbsResults=new TPWbsElementResults() });


            int id = 1;
            foreach (var item in data)
            {
                var newElement = new TPWbsElement();



                // Rows with any column count other than three are skipped silently, and they take
                // no Order number.
                if (item.Count() == 3)
                {
                    newElement.Id = item[0].Trim();
                    // Strips a trailing ".0", ".00" and so on that numeric sheet cells add, so
                    // "1.2.0" becomes "1.2" and "3.0" becomes "3"; the dot count drives the
                    // indent.
                    newElement.Id = Regex.Replace(newElement.Id, @"\.0+$", "");
                    newElement.Name = item[1].Trim();
                    double providedCost = 0;
                    if (!double.TryParse(item[2],out providedCost))
                        providedCost = 0;
                    newElement.ProvidedCost = providedCost;
                    // Order runs 1, 2, 3 across the accepted rows in input order, after the root's
                    // 0, and SetParentStatus relies on that sequence.
                    newElement.Order = id;
                    id++;

                    Guid uniqueId = Guid.Empty;
                    // Column 2 is the cost text, so it parses as a Guid only if the cost cell
                    // holds a Guid; any numeric cost gets a fresh Guid, and ProvidedCost is then
                    // 0.
                    if (!Guid.TryParse(item[2].Trim(), out uniqueId))
                        newElement.UniqueId = Guid.NewGuid().ToString();
                    else
                        newElement.UniqueId = (new Guid(item[2].Trim())).ToString();
                    newElement.Indent = GetIndent(newElement);
                    newElement.WbsElements = new TPWbsElements();
                    newElement.WbsResults = new TPWbsElementResults();
                    wbsElementsInFile.Add(newElement);
                }
            }

            // Must run after every row has its Order and Indent and before the tree is built,
            // since it compares each row against the whole list.
            SetParentStatus(ref wbsElementsInFile);


            TPWbsElementExtensionV1_4.BuildTreeV1_4(wbsElementsInFile.First(), wbsElementsInFile);

            var temp = new List<XMLSchemaV1_4.TPWbsElement>();
            temp.Add(wbsElementsInFile.First());

            wbsDoc.WbsMasterList = new TPWbsMasterList();
            wbsDoc.WbsMasterList.WbsElement = temp.ToArray();

            //Handle CostObject
            if (xmlWithPBS != string.Empty && xmlWithPBS != null)
            {
                TPWbs tempWbs = new TPWbs();
                string validateMessage = string.Empty;
                if (!DeserializeAndValidateWbsXml(ref tempWbs, xmlWithPBS, out validateMessage, appPath))
                    throw new Exception(string.Format("Invalid XML: {0}", validateMessage));

                // Collects the Guids of every element in the new tree; assignments in the kept
                // cost objects that point at any other element get dropped.
                var idList = new SortedDictionary<Guid, int>();
                if (wbsDoc.WbsMasterList != null && wbsDoc.WbsMasterList.WbsElement != null)
                    wbsDoc.WbsMasterList.WbsElement.First().GetWbsIdsV1_4(ref idList);

                if (tempWbs.PBSCostObjects != null && tempWbs.PBSCostObjects.CostObject != null && tempWbs.PBSCostObjects.CostObject.Count() > 0)
                    RemoveOldAssignments(ref tempWbs.PBSCostObjects.CostObject[0], idList);
                wbsDoc.PBSCostObjects = tempWbs.PBSCostObjects;
            }
            else
            {
                wbsDoc.PBSCostObjects = new TPPbsCostObjects();
            }


            XmlSerializer xmlSerializer = new XmlSerializer(wbsDoc.GetType());

            // The file is overwritten in UTF-8. If Serialize throws, Close is never reached and
            // the file stays open.
            StreamWriter sw = new StreamWriter(fileName, false, Encoding.UTF8);
            xmlSerializer.Serialize(sw, wbsDoc);
            sw.Flush();
            sw.Close();
            
        }

        private void RemoveOldAssignments(ref TPPbsCostObject co, SortedDictionary<Guid, int> data)
        {
            if (co.Activities != null && co.Activities.Activity != null)
            {
                // ToList takes a snapshot, although only the inner assignment arrays are replaced
                // here.
                foreach (var act in co.Activities.Activity.ToList())
                {
                    if (act.Resources != null && act.Resources.Resource != null)
                    {
                        foreach (var res in act.Resources.Resource.ToList())
                        {
                            if (res.AssignmentElementList != null && res.AssignmentElementList.WbsAssignmentElement != null)
                            {
                                var temp = new List<XMLSchemaV1_4.TPWbsAssignmentElement>();

                                foreach (var ae in res.AssignmentElementList.WbsAssignmentElement.ToList())
                                {
                                    // WbsElementId must be a well-formed Guid here, or new Guid
                                    // throws and the whole save stops.
                                    if (data.Keys.Contains(new Guid(ae.WbsElementId)))
                                        temp.Add(ae);
                                }
                                // Replaces the array with only the matching assignments, so a
                                // resource whose elements all vanished ends up with an empty list
                                // rather than null.
                                res.AssignmentElementList.WbsAssignmentElement = temp.ToArray();
                            }

                        }
                    }


                }
            }
            if (co.CostObjects != null && co.CostObjects.CostObject != null)
                for (int c = 0; c < co.CostObjects.CostObject.Count(); c++)
                {
                    var tmpCo = co.CostObjects.CostObject[c];
                    // Recurses into nested cost objects. The ref applies to a local copy of the
                    // reference, so the array slot itself is never reassigned; pruning works by
                    // changing the nested objects in place.
                    RemoveOldAssignments(ref tmpCo, data);
                }
        }

        public SortedDictionary<int, List<string>> GetWBSMapFromMapFile(string fileName, string appPath)
        {
            string validateMessage = string.Empty;
            XMLSchemaV1_4.TPWbs curWbs = new XMLSchemaV1_4.TPWbs();
            if (!DeserializeAndValidateWbsXml(ref curWbs, fileName, out validateMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateMessage));

            var returnMap = new SortedDictionary<int, List<string>>();

            if (curWbs.WbsMasterList == null)
                throw new Exception("tpmap file does not contain a valid WBS");

            if (curWbs.WbsMasterList.WbsElement == null)
                throw new Exception("tpmap file does not contain a valid WBS");

            foreach (var wbsElement in curWbs.WbsMasterList.WbsElement)
                wbsElement.GetWBSMapV1_4(ref returnMap);                

            return returnMap;
            
        }

        public SortedDictionary<Guid, List<List<string>>> GetHoursByMonthPerWbsElement(string fileName, string appPath)
        {
            var result = new SortedDictionary<Guid, List<List<string>>>();

            string validateMessage = string.Empty;
            XMLSchemaV1_4.TPWbs curWbs = new XMLSchemaV1_4.TPWbs();
            if (!DeserializeAndValidateWbsXml(ref curWbs, fileName, out validateMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateMessage));


            if (curWbs.WbsMasterList == null)
                throw new Exception("tpmap file does not contain a valid WBS");

            if (curWbs.WbsMasterList.WbsElement == null)
                throw new Exception("tpmap file does not contain a valid WBS");


            // Both of these null cases have already thrown above, so only the cost object check
            // below can return an empty result.
            if (curWbs.WbsMasterList == null || curWbs.WbsMasterList.WbsElement == null)
                return result;
            if (curWbs.PBSCostObjects == null || curWbs.PBSCostObjects.CostObject == null)
                return result; //no hours to return

            var idList = new SortedDictionary<Guid, int>();
            curWbs.WbsMasterList.WbsElement.First().GetWbsIdsV1_4(ref idList);

            // Hours are gathered from the first top-level cost object alone, once per element id
            // in the tree.
            foreach (var id in idList)
                curWbs.PBSCostObjects.CostObject.First().GetLaborReqirementByMonthPerResourceForWbsElementV1_4(id.Key, ref result);

            return result;
        }

        public SortedDictionary<Guid, List<string>> GetWBSResultsFromMapFile(string fileName, string appPath)
        {
            string validateMessage = string.Empty;
            XMLSchemaV1_4.TPWbs curWbs = new XMLSchemaV1_4.TPWbs();
            if (!DeserializeAndValidateWbsXml(ref curWbs, fileName, out validateMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateMessage));
            var returnMap = new SortedDictionary<Guid, List<string>>();

            if (curWbs.WbsMasterList == null)
                throw new Exception("tpmap file does not contain a valid WBS");

            if (curWbs.WbsMasterList.WbsElement == null)
                throw new Exception("tpmap file does not contain a valid WBS");

            foreach (var wbsElement in curWbs.WbsMasterList.WbsElement)
                wbsElement.GetWBSMapWithResultsV1_4(ref returnMap);
            return returnMap;
        }

        

        public string GetXmlFromFile(string fileName)
        {
            string xml = string.Empty;
            using (StreamReader sr = new StreamReader(fileName))
            {
                xml = sr.ReadToEnd();
                sr.Close();
            }
            return xml;
        }

        public void UpdateXMLForLaunchTypeAndTargetPath(string inboundFileName, string targetPath, string appPath, string outboundFileName)
        {
            string validateMessage = string.Empty;
            XMLSchemaV1_4.TPWbs curWbs = new XMLSchemaV1_4.TPWbs();
            if (!DeserializeAndValidateWbsXml(ref curWbs, inboundFileName, out validateMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateMessage));

            // Reading a file and saving it back always forces AutoLaunchMap, whatever launch type
            // the file had before.
            curWbs.LaunchType = TPWbsLaunchType.AutoLaunchMap;
            curWbs.TargetPath = targetPath;

            XmlSerializer xmlSerializerp = new XmlSerializer(curWbs.GetType());
            StreamWriter sw = new StreamWriter(outboundFileName, false, Encoding.UTF8);
            xmlSerializerp.Serialize(sw, curWbs);
            sw.Flush();
            sw.Close();

        }

        public string GetTargetFileFromTPMap(string targetpath, string appPath)
        {
            string validateMessage;
            XMLSchemaV1_4.TPWbs curWbs = new XMLSchemaV1_4.TPWbs();
            if (!DeserializeAndValidateWbsXml(ref curWbs, targetpath, out validateMessage, appPath))
                throw new Exception(string.Format("Inavlid XML: {0}", validateMessage));
            return curWbs.TargetPath;
        }

        public string GetLaunchType(string targetpath, string appPath)
        {
            string validateMessage;
            XMLSchemaV1_4.TPWbs curWbs = new XMLSchemaV1_4.TPWbs();
            if (!DeserializeAndValidateWbsXml(ref curWbs, targetpath, out validateMessage, appPath))
                throw new Exception(string.Format("Inavlid XML: {0}", validateMessage));
            return curWbs.LaunchType.ToString();
        }

        public SortedDictionary<Guid, int> GetWbsIdsInOrder(string fileName, string appPath)
        {
            string validateMessage = string.Empty;
            XMLSchemaV1_4.TPWbs curWbs = new XMLSchemaV1_4.TPWbs();
            if (!DeserializeAndValidateWbsXml(ref curWbs, fileName, out validateMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateMessage));

            var returnMap = new SortedDictionary<Guid, int>();

            if (curWbs.WbsMasterList == null)
                throw new Exception("tpmap file does not contain a valid WBS");

            if (curWbs.WbsMasterList.WbsElement == null)
                throw new Exception("tpmap file does not contain a valid WBS");

            foreach (var wbsElement in curWbs.WbsMasterList.WbsElement)
                wbsElement.GetWbsIdsV1_4(ref returnMap);

            return returnMap;

        }

        #region private Methods

        private bool DeserializeAndValidateWbsXml(ref XMLSchemaV1_4.TPWbs curWbs, string inboundFileName, out string validateMessage, string appPath)
        {
            string errMessage = string.Empty;
            bool success = true;

            XmlSchemaSet schemaSet = new XmlSchemaSet();
            // appPath is joined by plain concatenation, so it must end with a path separator.
            string xmlPath = appPath + @"TPWbsV1_4.xsd";
            schemaSet.Add(null, xmlPath);

            Exception firstException = null;

            XmlReaderSettings settings = new XmlReaderSettings()
            {
                Schemas = schemaSet,
                ValidationType = ValidationType.Schema,
                ValidationFlags = XmlSchemaValidationFlags.ReportValidationWarnings | XmlSchemaValidationFlags.ProcessIdentityConstraints,

            };

            settings.ValidationEventHandler += (sender, args) =>
            {
                // Warnings mark the file invalid as well, but only keep their message; a later
                // event overwrites errMessage, so just the last message reaches the caller.
                if (args.Severity == XmlSeverityType.Warning)
                {
                    success = false;
                    errMessage = args.Message;
                    return;
                }

                // The first real validation error is kept and rethrown once deserializing
                // finishes, so schema errors come out as exceptions instead of a false return
                // value.
                if (firstException == null)
                    firstException = args.Exception;

                success = false;
                errMessage = args.Exception.ToString();

                return;

            };

            //executes deserializer and validation
            using (XmlReader reader = XmlReader.Create(inboundFileName, settings))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(XMLSchemaV1_4.TPWbs));
                // Validation happens while the serializer reads the file, so the handler fires
                // during this call and curWbs is already replaced when the result is checked.
                curWbs = (XMLSchemaV1_4.TPWbs)serializer.Deserialize(reader);
            }

            if (firstException != null)
                throw firstException;
            validateMessage = errMessage;
            return success;


        }

        private int GetIndent(XMLSchemaV1_4.TPWbsElement e)
        {
            // Indent is the dot count of the Id: "1" gives 0, "1.2" gives 1, "1.2.3" gives 2. The
            // synthetic root has an empty Id and would give 0, so it sets Indent -1 itself.
            return e.Id.Split(new char[] { '.' }).Count() - 1;
        }

        private void SetParentStatus(ref List<XMLSchemaV1_4.TPWbsElement> eleList)
        {
            foreach (var e in eleList)
            {
                // An element is a parent only when the very next row by Order sits one level
                // deeper. Rows must arrive in outline order, or a parent whose child is not
                // directly below it stays a leaf.
                if (eleList.Where(q => q.Order == e.Order + 1 && q.Indent == e.Indent + 1).Count() > 0)
                    e.IsParent = true;
            }
        }

        #endregion
    }

}
