/*
 * Converts between the version 1.2 TPWbs XML format and the in-memory WBS and PBS trees, in both
 * directions. Reading goes through DeserializeAndValidateWbsXml, which validates the file against
 * TPWbsV1_2.xsd while XmlSerializer fills the TP object graph. The recursive builders then turn
 * that graph into WbsTreeNode/WbsTreeLeaf and PBSTreeNode/PBSTreeLeaf objects. Whenever both trees
 * are built, the WBS tree comes first, because each resource assignment looks up its WBS element's
 * full name and order in it. Writing runs the other way: both trees are flattened into a TPWbs and
 * serialized to a string or a UTF-8 file. Several interface members at the end do no work or
 * throw.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Newtonsoft.Json;
using System.Xml;

using TP = LaunchPadUtility.XMLSchemaV1_2;
using System.IO;

using System.Xml.Serialization;

using System.Xml.Schema;

using EMViewerLib.Domain;

using LaunchPadUtility;
using Utility = EMViewerLib.Domain.Utility;


namespace EMViewerLib.BL
{
    /// <summary>
    /// Implements IXmlHandler for schema version 1.2. The only instance state is the string mapper
    /// handed to each activity it reads.
    /// </summary>
    class XmlHandlerV1_2 : IXmlHandler
    {
        /// <summary>
        /// Passed into every PBSTreeAct created by GetNewPBSTreeAct; nothing else in this class
        /// reads it.
        /// </summary>
        private IStringMapper myStringMapper;

        /// <summary>
        /// Stores the mapper as given. A null mapper is not checked here and is simply forwarded to
        /// the activities.
        /// </summary>
        public XmlHandlerV1_2(IStringMapper sm)
        {
            myStringMapper = sm;
        }

        /// <summary>
        /// Parses the file, builds the WBS tree and overwrites resource assignments on the caller's
        /// existing pbsNode tree in place. The returned WBS tree is what those assignments resolve
        /// their names and orders against.
        /// </summary>
        public WbsTreeNode FillWbsNodeFromXml(PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol)
        {
            return InternalFillWbsNodeFromXml(pbsNode, xml, appPath, out currencySymbol, true);
        }

        /// <summary>
        /// Same parse and WBS build as FillWbsNodeFromXml, but pbsNode is left untouched and the
        /// file needs no PBS cost object.
        /// </summary>
        public WbsTreeNode FillWbsNodeFromXmlNoAssignment(PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol)
        {
            return InternalFillWbsNodeFromXml(pbsNode, xml, appPath, out currencySymbol, false);
        }

        /// <summary>
        /// Builds only the WBS tree from the XML and then copies the XML's resource assignments
        /// onto the existing pbsNode tree, matching cost objects by definition name and order. The
        /// copying is skipped when addAssignments is false.
        /// </summary>
        private WbsTreeNode InternalFillWbsNodeFromXml(PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol, bool addAssignments)
        {
            string XMLValidationMessage = string.Empty;
            TP.TPWbs xmlWbsDoc = new TP.TPWbs();

            // The xml argument is handed to XmlReader.Create as an input URI, so it names a file
            // rather than holding XML text. Schema errors throw from inside the call; only
            // warnings reach the Invalid XML exception here.
            if (!DeserializeAndValidateWbsXml(ref xmlWbsDoc, xml, out XMLValidationMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", XMLValidationMessage));

            WbsTreeElement wbsRootEle = new WbsTreeElement();
            // First() throws on an empty master list; unlike FillWbsAndPbsNodeFromXml, this path
            // requires at least one WBS element, and a PBS cost object when assignments are added.
            TP.TPWbsElement xmlRootElement = xmlWbsDoc.WbsMasterList.WbsElement.First();
            wbsRootEle.Indent = xmlRootElement.Indent;
            // Only the root name is trimmed. Contains treats the delimiter as plain text while
            // Regex.Split treats it as a pattern, and the part before the first match is kept.
            // Child names below the root are copied whole by GetNewWbsTreeNode and
            // GetNewWbsTreeLeaf.
            if (xmlRootElement.Name.Contains(Utility.GetDelimiter()))
            {
                string[] nameParts = System.Text.RegularExpressions.Regex.Split(xmlRootElement.Name, Utility.GetDelimiter());
                wbsRootEle.Name = nameParts[0];
            }
            else
            {
                wbsRootEle.Name = xmlRootElement.Name;
            }
            wbsRootEle.WbsId = xmlRootElement.Id;
            wbsRootEle.Order = xmlRootElement.Order;
            // new Guid throws FormatException when UniqueId is not a valid GUID string, which
            // aborts the whole load.
            wbsRootEle.UniqueId = new Guid(xmlRootElement.UniqueId);
            wbsRootEle.BottomsUpCost = xmlRootElement.ProvidedCost;

            WbsTreeNode wbsTreeNode = new WbsTreeNode(wbsRootEle);
            // Child elements are added recursively under this root. The root itself is always a
            // node, even when it has no children.
            BuildWbsTree(wbsTreeNode, xmlRootElement);

            // Only the first top-level cost object is matched against pbsNode; any further
            // top-level cost objects in the file are ignored.
            TP.TPPbsCostObject pbsCO = xmlWbsDoc.PBSCostObjects.CostObject.FirstOrDefault();

            if (addAssignments)
                AssignAssignmentsFromXml(pbsCO, wbsTreeNode, pbsNode);

            // Assigned last, so when assignment copying throws, the caller receives neither a
            // currency symbol nor a tree.
            currencySymbol = xmlWbsDoc.CurrencySymbol;
            return wbsTreeNode;
        }

        /// <summary>
        /// Builds both trees fresh from the file. Either output is null when its section is missing
        /// or empty, and the currency symbol is returned whenever validation passes. If the WBS is
        /// absent but a PBS resource carries assignments, the name lookup on the null WBS tree
        /// throws, so a file with assignments needs a WBS section.
        /// </summary>
        public void FillWbsAndPbsNodeFromXml(out WbsTreeNode outWbsTreeNode, out PBSTreeNode outPbsTreeNode, out string currencySymbol, string xml, string appPath, LifeCylcleList lcList)
        {
            string xmlValidationMessage = string.Empty;
            TP.TPWbs xmlWbsDoc = new TP.TPWbs();

            if (!DeserializeAndValidateWbsXml(ref xmlWbsDoc, xml, out xmlValidationMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", xmlValidationMessage));

            WbsTreeNode wbsTreeNode = null;
            // Guards against a missing master list, a missing array and an empty array, so a file
            // with no WBS still loads.
            if (xmlWbsDoc.WbsMasterList != null && xmlWbsDoc.WbsMasterList.WbsElement != null && xmlWbsDoc.WbsMasterList.WbsElement.Count() > 0)
            {
                WbsTreeElement wbsRootEle = new WbsTreeElement();
                // First cannot fail here because the condition above already requires at least one
                // element.
                TP.TPWbsElement xmlRootElement = xmlWbsDoc.WbsMasterList.WbsElement.First();
                wbsRootEle.Indent = xmlRootElement.Indent;
                if (xmlRootElement.Name.Contains(Utility.GetDelimiter()))
                {
                    string[] nameParts = System.Text.RegularExpressions.Regex.Split(xmlRootElement.Name, Utility.GetDelimiter());
                    wbsRootEle.Name = nameParts[0];
                }
                else
                {
                    wbsRootEle.Name = xmlRootElement.Name;
                }
                wbsRootEle.WbsId = xmlRootElement.Id;
                wbsRootEle.Order = xmlRootElement.Order;
                wbsRootEle.UniqueId = new Guid(xmlRootElement.UniqueId);
                wbsRootEle.BottomsUpCost = xmlRootElement.ProvidedCost;

                wbsTreeNode = new WbsTreeNode(wbsRootEle);
                BuildWbsTree(wbsTreeNode, xmlRootElement);
            }

            PBSTreeNode pbsTreeNode = null;
            if (xmlWbsDoc.PBSCostObjects != null && xmlWbsDoc.PBSCostObjects.CostObject != null && xmlWbsDoc.PBSCostObjects.CostObject.Count() > 0)
            {
                TP.TPPbsCostObject pbsCO = xmlWbsDoc.PBSCostObjects.CostObject.First();

                // The root cost object is built separately because BuildPbsTree only creates
                // children. Every cost object receives the same wbsTreeNode for resolving
                // assignment names.
                pbsTreeNode = new PBSTreeNode(GetNewPBSTreeCO(pbsCO, wbsTreeNode, lcList), null);
                BuildPbsTree(pbsTreeNode, wbsTreeNode, pbsCO, lcList);
            }
            
            outWbsTreeNode = wbsTreeNode;
            outPbsTreeNode = pbsTreeNode;
            currencySymbol = xmlWbsDoc.CurrencySymbol;
        }

        /// <summary>
        /// Rebuilds both trees from the file solely to collect assignments. The WBS tree is
        /// optional, but a missing or empty PBS section throws, because the collection is read from
        /// the PBS root.
        /// </summary>
        public SortedDictionary<string, PbsTreeWbsAssignmentElement> GetGenericAssignments(string xml, string appPath, LifeCylcleList lcList)
        {
            string xmlValidationMessage = string.Empty;
            TP.TPWbs xmlWbsDoc = new TP.TPWbs();

            if (!DeserializeAndValidateWbsXml(ref xmlWbsDoc, xml, out xmlValidationMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", xmlValidationMessage));

            WbsTreeNode wbsTreeNode = null;
            if (xmlWbsDoc.WbsMasterList != null && xmlWbsDoc.WbsMasterList.WbsElement != null && xmlWbsDoc.WbsMasterList.WbsElement.Count() > 0)
            {
                WbsTreeElement wbsRootEle = new WbsTreeElement();
                TP.TPWbsElement xmlRootElement = xmlWbsDoc.WbsMasterList.WbsElement.First();
                wbsRootEle.Indent = xmlRootElement.Indent;
                // Unlike the two methods above, the root name is kept whole, including any
                // delimiter and the text after it.
                wbsRootEle.Name = wbsRootEle.Name = xmlRootElement.Name;
                wbsRootEle.WbsId = xmlRootElement.Id;
                wbsRootEle.Order = xmlRootElement.Order;
                wbsRootEle.UniqueId = new Guid(xmlRootElement.UniqueId);
                wbsRootEle.BottomsUpCost = xmlRootElement.ProvidedCost;

                wbsTreeNode = new WbsTreeNode(wbsRootEle);
                BuildWbsTree(wbsTreeNode, xmlRootElement);
            }

            // Checked before First, so an empty list produces this message instead of an
            // InvalidOperationException.
            if (xmlWbsDoc.PBSCostObjects == null || xmlWbsDoc.PBSCostObjects.CostObject == null || xmlWbsDoc.PBSCostObjects.CostObject.Count() < 1)
                throw new Exception("Xml does not contain any PBS elements.");

            TP.TPPbsCostObject pbsCO = xmlWbsDoc.PBSCostObjects.CostObject.First();
            PBSTreeNode pbsTreeNode = new PBSTreeNode(GetNewPBSTreeCO(pbsCO, wbsTreeNode, lcList), null);
            // Built with a possibly null wbsTreeNode, under the same rule as
            // FillWbsAndPbsNodeFromXml: any assignment in the file needs a WBS to resolve against.
            BuildPbsTree(pbsTreeNode, wbsTreeNode, pbsCO, lcList);

            SortedDictionary<string, PbsTreeWbsAssignmentElement> retDic = new SortedDictionary<string, PbsTreeWbsAssignmentElement>();
            // The PBS tree fills retDic through its own GetGenericAssignments; the sorted
            // dictionary orders entries by their string key.
            pbsTreeNode.GetGenericAssignments(ref retDic);


            return retDic;
        }

        /// <summary>
        /// Rebuilds the children of wbsNode from the XML element, recursing depth first in XML
        /// order. An element becomes a WbsTreeNode when it has at least one child element and a
        /// WbsTreeLeaf otherwise, so a parent whose child list is empty in the file reads back as a
        /// leaf.
        /// </summary>
        private void BuildWbsTree(WbsTreeNode wbsNode, TP.TPWbsElement tpWbsElement)
        {
            // Clearing first makes the call replace, rather than append to, any existing children
            // of wbsNode.
            wbsNode.GetChildren().Clear();
            // Assumes WbsElements is never null for any element read from the XML; a childless
            // element reads back with a null array, which counts as empty.
            List<TP.TPWbsElement> tpWbsEles = new List<TP.TPWbsElement>(tpWbsElement.WbsElements.WbsElement ?? new TP.TPWbsElement[0]);
            
            List<WbsTreeBase> kids = new List<WbsTreeBase>();

            foreach (TP.TPWbsElement ele in tpWbsEles)
            {
                // Each child's own WbsElements wrapper is dereferenced here too, so every element
                // in the file must carry one. BuildWbsXmlTree always writes it.
                if (ele.WbsElements.WbsElement != null && ele.WbsElements.WbsElement.Count() > 0)
                {
                    WbsTreeNode newWbsNode = GetNewWbsTreeNode(ele);
                    BuildWbsTree(newWbsNode, ele);
                    wbsNode.GetChildren().Add(newWbsNode);
                }
                else
                {
                    WbsTreeLeaf newWbsLeaf = GetNewWbsTreeLeaf(ele);
                    wbsNode.GetChildren().Add(newWbsLeaf);
                }
            }
        }

        /// <summary>
        /// Copies the element's fields onto a new node without children; BuildWbsTree adds them
        /// afterwards. The name is copied as is, with no delimiter trimming.
        /// </summary>
        private WbsTreeNode GetNewWbsTreeNode(TP.TPWbsElement tpEle)
        {
            WbsTreeElement newWbsEle = new WbsTreeElement();
            newWbsEle.Indent = tpEle.Indent;
            newWbsEle.Name = tpEle.Name;
            newWbsEle.WbsId = tpEle.Id;
            newWbsEle.Order = tpEle.Order;
            newWbsEle.UniqueId = new Guid(tpEle.UniqueId);
            newWbsEle.BottomsUpCost = tpEle.ProvidedCost;

            WbsTreeNode newWbsNode = new WbsTreeNode(newWbsEle);

            return newWbsNode;
        }

        /// <summary>
        /// Same field copy as GetNewWbsTreeNode, but wrapped as a leaf. BuildWbsTree uses it for
        /// elements with no child elements.
        /// </summary>
        private WbsTreeLeaf GetNewWbsTreeLeaf(TP.TPWbsElement tpEle)
        {
            WbsTreeElement newWbsEle = new WbsTreeElement();
            newWbsEle.Indent = tpEle.Indent;
            newWbsEle.Name = tpEle.Name;
            newWbsEle.WbsId = tpEle.Id;
            newWbsEle.Order = tpEle.Order;
            newWbsEle.UniqueId = new Guid(tpEle.UniqueId);
            newWbsEle.BottomsUpCost = tpEle.ProvidedCost;

            WbsTreeLeaf newWbsLeaf = new WbsTreeLeaf(newWbsEle);

            return newWbsLeaf;
        }

        /// <summary>
        /// Rebuilds the children of pbsNode from xmlCO, depth first in XML order. A child whose
        /// CostObjects wrapper is missing, has no array or has an empty array becomes a
        /// PBSTreeLeaf. Any other child becomes a PBSTreeNode and is expanded recursively. Each
        /// created cost object reads its inputs, metrics, activities and assignments through
        /// GetNewPBSTreeCO.
        /// </summary>
        private void BuildPbsTree(PBSTreeNode pbsNode, WbsTreeNode wbsNode, TP.TPPbsCostObject xmlCO, LifeCylcleList lcList)
        {
            // Cleared before the early return, so a cost object without children ends with an
            // empty child list rather than its old one.
            pbsNode.GetChildren().Clear();
            if (xmlCO.CostObjects == null || xmlCO.CostObjects.CostObject == null || xmlCO.CostObjects.CostObject.Count() == 0)
                return;

            List<TP.TPPbsCostObject> tpCO = new List<TP.TPPbsCostObject>(xmlCO.CostObjects.CostObject);

            foreach (TP.TPPbsCostObject tpEle in tpCO)
            {
                if (tpEle.CostObjects == null || tpEle.CostObjects.CostObject == null || tpEle.CostObjects.CostObject.Count() == 0)
                {
                    PBSTreeCO newPBSCO = GetNewPBSTreeCO(tpEle, wbsNode, lcList);

                    PBSTreeLeaf newPBSLeaf = new PBSTreeLeaf(newPBSCO, null);
                    pbsNode.GetChildren().Add(newPBSLeaf);
                }
                else
                {
                    PBSTreeCO newPBSCO = GetNewPBSTreeCO(tpEle, wbsNode, lcList);

                    PBSTreeNode newPBSNode = new PBSTreeNode(newPBSCO, null);
                    BuildPbsTree(newPBSNode, wbsNode, tpEle, lcList);
                    pbsNode.GetChildren().Add(newPBSNode);
                }
            }
        }

        /// <summary>
        /// Reads the file at fileName into curWbs while validating it against the version 1.2
        /// schema. It returns true with an empty message when no event fires. When only warnings
        /// fire, it returns false with the message of the last one. Any schema error is rethrown
        /// after deserializing finishes, and the first error is the one raised. Failures from
        /// XmlSerializer itself propagate directly.
        /// </summary>
        public static bool DeserializeAndValidateWbsXml(ref TP.TPWbs curWbs, string fileName, out string validateMessage, string appPath)
        {
            string errMessage = string.Empty;
            bool success = true;

            // Provide and Validate Schema
            XmlSchemaSet schemas = new XmlSchemaSet();
            // The schema name is appended directly, so appPath must end with a directory
            // separator. Without it, the folder and file names run together and the path points at
            // the wrong file.
            string schemaPath = appPath + "TPWbsV1_2.xsd";
            schemas.Add(null, schemaPath);

            // Holds only the first error, so later errors cannot replace the exception that is
            // thrown.
            Exception firstException = null;

            // Create the XmlReader object.
            XmlReaderSettings settings = new XmlReaderSettings
            {
                Schemas = schemas,
                ValidationType = ValidationType.Schema,
                ValidationFlags = XmlSchemaValidationFlags.ProcessIdentityConstraints | XmlSchemaValidationFlags.ReportValidationWarnings
            };
            // Provide a validation event handler
            settings.ValidationEventHandler += (sender, args) => {
                // ReportValidationWarnings routes warnings to this handler. They fail validation
                // without throwing, and each one overwrites errMessage.
                if (args.Severity == XmlSeverityType.Warning)
                {
                    success = false;
                    errMessage = args.Message;
                }
                else
                {                    
                    // Errors do not stop the reader, so the serializer still consumes the whole
                    // document. The first recorded error is thrown after the reader is disposed.
                    if (firstException == null)
                    {
                        firstException = args.Exception;
                    }
                    success = false;
                    errMessage = args.Exception.ToString();
                }
            };
            XmlSerializer deserializer;
            // The using block disposes the reader, and with it the file handle, before any stored
            // error is thrown.
            using (XmlReader reader = XmlReader.Create(fileName, settings))
            {
                deserializer = new XmlSerializer(typeof(TP.TPWbs));
                // Validation happens while the serializer pulls nodes from the validating reader,
                // so the handler has run over the whole document by the time this returns.
                curWbs = (TP.TPWbs)deserializer.Deserialize(reader);
            }

            if (firstException != null)
            {
                // Throwing the recorded exception keeps the schema's own message. Callers see the
                // Invalid XML wrapper only for warnings, not for errors.
                throw firstException;
            }

            validateMessage = errMessage;
            return success;
        }

        /// <summary>
        /// Flattens both trees into a TPWbs and returns the serialized XML as a string. A null
        /// wbsNode or pbsNode yields an empty array rather than a missing element, so the result
        /// still carries both sections. Because the writer is a StringWriter, XmlSerializer writes
        /// a UTF-16 encoding declaration into the string.
        /// </summary>
        public string GetFullXml(string projName, Guid projId, string currencySymbol, WbsTreeNode wbsNode, PBSTreeNode pbsNode, List<List<string>> resultData, LaunchInfo li)
        {
            TP.TPWbs tpWbs = new TP.TPWbs();
            tpWbs.Name = projName;
            // The project GUID is written in its default hyphenated format.
            tpWbs.Id = projId.ToString();
            tpWbs.CurrencySymbol = currencySymbol;
            tpWbs.WbsMasterList = new TP.TPWbsMasterList();

            if (wbsNode != null)
            {
                TP.TPWbsElement tpWbsRoot = BuildWbsXmlTree(wbsNode);
                tpWbs.WbsMasterList = new TP.TPWbsMasterList();
                // Only a single root is written; the reading methods likewise take only the first
                // master list element.
                tpWbs.WbsMasterList.WbsElement = new TP.TPWbsElement[1] { tpWbsRoot };
            }
            else
            {
                tpWbs.WbsMasterList.WbsElement = new TP.TPWbsElement[0];
            }

            tpWbs.PBSCostObjects = new TP.TPPbsCostObjects();

            if (pbsNode != null)
            {
                // BuildPbsFullXmlTree also writes activities, resources and assignments, so the
                // string holds everything the Fill methods and GetGenericAssignments read back.
                TP.TPPbsCostObject tpPbsRoot = BuildPbsFullXmlTree(pbsNode);

                tpWbs.PBSCostObjects = new TP.TPPbsCostObjects();
                tpWbs.PBSCostObjects.CostObject = new TP.TPPbsCostObject[1] { tpPbsRoot };
            }
            else
            {
                tpWbs.PBSCostObjects.CostObject = new TP.TPPbsCostObject[0];
            }

            XmlSerializer s = new XmlSerializer(tpWbs.GetType());

            StringWriter writer = new StringWriter();
            s.Serialize(writer, tpWbs);
            writer.Flush();
            string ret = writer.ToString();
            writer.Close();

            return ret;
        }

        /// <summary>
        /// Builds the same TPWbs as GetFullXml but writes it to fileName as UTF-8. Because append
        /// is false, any existing file is replaced.
        /// </summary>
        public void SaveFullXmlToFile(string projName, Guid projId, string currencySymbol, WbsTreeNode wbsNode, PBSTreeNode pbsNode, List<List<string>> resultData, LaunchInfo li, string fileName)
        {
            TP.TPWbs tpWbs = new TP.TPWbs();
            tpWbs.Name = projName;
            tpWbs.Id = projId.ToString();
            tpWbs.CurrencySymbol = currencySymbol;
            tpWbs.WbsMasterList = new TP.TPWbsMasterList();

            if (wbsNode != null)
            {
                TP.TPWbsElement tpWbsRoot = BuildWbsXmlTree(wbsNode);
                tpWbs.WbsMasterList = new TP.TPWbsMasterList();
                tpWbs.WbsMasterList.WbsElement = new TP.TPWbsElement[1] { tpWbsRoot };
            }
            else
            {
                tpWbs.WbsMasterList.WbsElement = new TP.TPWbsElement[0];
            }

            tpWbs.PBSCostObjects = new TP.TPPbsCostObjects();

            if (pbsNode != null)
            {
                TP.TPPbsCostObject tpPbsRoot = BuildPbsFullXmlTree(pbsNode);

                tpWbs.PBSCostObjects = new TP.TPPbsCostObjects();
                tpWbs.PBSCostObjects.CostObject = new TP.TPPbsCostObject[1] { tpPbsRoot };
            }
            else
            {
                tpWbs.PBSCostObjects.CostObject = new TP.TPPbsCostObject[0];
            }

            XmlSerializer s = new XmlSerializer(tpWbs.GetType());

            // The StreamWriter's UTF-8 encoding is what XmlSerializer names in the XML declaration
            // it writes.
            StreamWriter writer = new StreamWriter(fileName, false, Encoding.UTF8);
            s.Serialize(writer, tpWbs);
            writer.Flush();
            writer.Close();
        }

        /// <summary>
        /// Converts a WBS tree into TP elements depth first, keeping child order, and skips null
        /// children. The UniqueId is written as a GUID string, which the readers parse back with
        /// new Guid. Leaves and nodes are written alike; the reader tells them apart only by
        /// whether the child array has entries.
        /// </summary>
        private TP.TPWbsElement BuildWbsXmlTree(WbsTreeBase wbsNode)
        {
            TP.TPWbsElement retEle = new TP.TPWbsElement();
            retEle.Id = wbsNode.Id;
            retEle.Indent = wbsNode.Indent;
            retEle.Name = wbsNode.Name;
            retEle.Order = wbsNode.Order;
            retEle.UniqueId = wbsNode.UniqueId.ToString();
            retEle.ProvidedCost = wbsNode.BottomsUpCost;

            List<TP.TPWbsElement> tpKids = new List<TP.TPWbsElement>();
            foreach (WbsTreeBase kid in wbsNode.GetChildren())
            {
                if (kid != null)
                {
                    tpKids.Add(BuildWbsXmlTree(kid));
                }
            }

            // A populated child array is written only when at least one child is non-null. If
            // every child is null, the element is written, and later read, as a leaf.
            if (tpKids.Count() > 0)
            {
                retEle.WbsElements = new TP.TPWbsElements();
                retEle.WbsElements.WbsElement = tpKids.ToArray();
            }
            else
            {
                retEle.WbsElements = new TP.TPWbsElements();
                TP.TPWbsElement[] blankList = new TP.TPWbsElement[0];  //need this to serialize the list.  Empty list returns a null object.

                retEle.WbsElements.WbsElement = blankList;
            }
                        
            return retEle;
        }

        /// <summary>
        /// Converts a PBS tree into TP cost objects depth first, writing each cost object's fields,
        /// activities, inputs, metrics and children. Inputs, Metrics and CostObjects are always
        /// set, possibly to empty arrays, so BuildPbsTree reads an empty CostObjects array back as
        /// a leaf.
        /// </summary>
        private TP.TPPbsCostObject BuildPbsFullXmlTree(PBSTreeBase pbsNode)
        {   
            TP.TPPbsCostObject retEle = new TP.TPPbsCostObject();

            //Add the cost object detail

            PBSTreeCO co = pbsNode.GetCO();
            // The cost object's EstimatedCostLabor and LRAssigned are not written. GetNewPBSTreeCO
            // sets both to zero when the file is read back.
            retEle.DefinitionName = co.DefinitionName;
            retEle.Indent = co.Indent;
            retEle.Name = co.Name;
            retEle.Order = co.Order;
            // The cost object's Id is stored as TPId, the attribute that GetNewPBSTreeCO parses
            // back into Id.
            retEle.TPId = co.Id.ToString();
            retEle.UniqueId = co.UniqueId.ToString();
            retEle.Note = co.Note;
            retEle.EstimatedCost = co.EstimatedCost;
            retEle.LaborRequirement = co.LaborRequirement;

            AddActivitiesToTPWbsCostObject(ref retEle, co);
           
            //Add the cost object Inputs
            List<TP.TPPbsInput> tpInputs = new List<TP.TPPbsInput>();
            List<PBSTreeInput> inputs = co.GetInputs();
            foreach (PBSTreeInput input in inputs)
            {
                TP.TPPbsInput newInput = new TP.TPPbsInput();
                // Only Name is written for an input. On reading, GetNewPBSTreeCO copies that name
                // into Name, DefinitionName and InternalName alike.
                newInput.Id = input.Id.ToString();
                newInput.Name = input.Name;
                newInput.Value = input.Value;
                newInput.Unit = input.Unit;
                newInput.Note = input.Note;
                newInput.IsCurrencyType = input.IsCurrencyType;
                newInput.IsHoursType = input.IsHoursType;
                tpInputs.Add(newInput);
            }

            retEle.Inputs = new TP.TPPbsInputs();
            // Set even when empty, so the element is always present in the output.
            retEle.Inputs.Input = tpInputs.ToArray();

            //Add the cost Metrics
            List<TP.TPPbsMetric> tpMets = new List<TP.TPPbsMetric>();
            List<PBSTreeMetric> mets = co.GetMetrics();
            foreach (PBSTreeMetric met in mets)
            {
                TP.TPPbsMetric newMet = new TP.TPPbsMetric();
                // Metrics follow the same rule as inputs: the name is the only naming field that
                // survives the round trip, and metrics carry no note.
                newMet.Id = met.Id.ToString();
                newMet.Name = met.Name;
                newMet.Unit = met.Unit;
                newMet.Value = met.Value;
                newMet.IsCurrencyType = met.IsCurrencyType;
                newMet.IsHoursType = met.IsHoursType;
                tpMets.Add(newMet);
            }
            retEle.Metrics = new TP.TPPbsMetrics();
            retEle.Metrics.Metric = tpMets.ToArray();
            

            //Add the kids
            List<TP.TPPbsCostObject> tpCOs = new List<TP.TPPbsCostObject>();
            // Children are written in the tree's list order, which is the order in which
            // BuildPbsTree later recreates them.
            List<PBSTreeBase> kids = pbsNode.GetChildren();
            foreach (PBSTreeBase kid in kids)
            {
                tpCOs.Add(BuildPbsFullXmlTree(kid));
            }

            var costObj = new TP.TPPbsCostObjects();
            costObj.CostObject = tpCOs.ToArray();
            retEle.CostObjects = costObj;
            
            return retEle;
        }

        /// <summary>
        /// Writes the cost object's activities in the order GetAllActivitiesInOrder returns, each
        /// with its resources and their WBS assignments. Resource amounts are converted from double
        /// to decimal. Every assignment type must map to a schema type, or the whole save throws.
        /// </summary>
        private void AddActivitiesToTPWbsCostObject(ref TP.TPPbsCostObject tpCO, PBSTreeCO co)
        {
            List<PBSTreeAct> co_acts = co.GetAllActivitiesInOrder();
            List<TP.TPPbsActivity> tpActs = new List<TP.TPPbsActivity>();

            foreach (PBSTreeAct act in co_acts)
            {
                TP.TPPbsActivity tpAct = new TP.TPPbsActivity();
                tpAct.EstimatedCost = act.EstimatedCost;
                tpAct.EstimatedCostLabor = act.EstimatedCostLabor;
                tpAct.Id = act.Id.ToString();
                tpAct.LaborRequirement = act.LaborRequirement;
                tpAct.Name = act.Name;
                tpAct.Order = act.Order;
                
                tpAct.Resources = new TP.TPPbsResources();
                
                List<TP.TPPbsResource> tpResources = new List<TP.TPPbsResource>();
                foreach ( PBSTreeResource res in act.myRes)
                {
                    TP.TPPbsResource tpRes = new TP.TPPbsResource();
                    tpRes.Name = res.Name;
                    tpRes.Id = res.Id.ToString();
                    // Convert.ToDecimal throws OverflowException for NaN, infinity or a value
                    // outside the decimal range.
                    tpRes.EstimatedCost = Convert.ToDecimal(res.EstimatedCost);
                    SetTPPbsResourceType(ref tpRes, res.Type);
                    // Labor requirement is written only for labor resources, and
                    // GetNewPBSTreeResource reads it back only for that type.
                    if (tpRes.ResourceType == TP.TPPbsResourceType.Labor)
                        tpRes.LaborRequirement = Convert.ToDecimal(res.LaborRequirement);

                    List<TP.TPWbsAssignmentElement> tpAssignElems = new List<TP.TPWbsAssignmentElement>();
                    foreach (KeyValuePair<Guid,PbsTreeWbsAssignmentElement> kvp in res.AssignmentElements)
                    {
                        PbsTreeWbsAssignmentElement ele = kvp.Value;
                        TP.TPWbsAssignmentElement tpEle = new TP.TPWbsAssignmentElement();
                        tpEle.WbsElementId = ele.WbsElementId.ToString();
                        tpEle.PercentLabor = ele.PercentLabor;
                        tpEle.PercentNonLabor = ele.PercentNonLabor;
                        // An assignment with the Undefined type makes
                        // SetTPWbsAssignmentElementType throw, which aborts the save.
                        SetTPWbsAssignmentElementType(ref tpEle, ele.Type);
                        // Hours are written only for activity assignments with explicitly
                        // specified hours; everything else gets 0.0. The readers call SpecifyHours
                        // only when Hours exceeds 0.0, so a written 0.0 reads back as unspecified.
                        // For example, 8.5 specified hours round-trip, while 0 specified hours
                        // come back unspecified.
                        if (ele.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance && ele.HourValueSpecified)
                            tpEle.Hours = ele.Hours;
                        else tpEle.Hours = 0.0;
                        tpAssignElems.Add(tpEle);
                    }

                    tpRes.AssignmentElementList = new TP.TPWbsAssignmentElementList();
                    tpRes.AssignmentElementList.WbsAssignmentElement = tpAssignElems.ToArray();

                    tpResources.Add(tpRes);
                }

                tpAct.Resources.Resource = tpResources.ToArray();

                tpActs.Add(tpAct);
            }

            tpCO.Activities = new TP.TPPbsActivities();
            tpCO.Activities.Activity = tpActs.ToArray();
        }

        /// <summary>
        /// Walks the XML cost objects and the existing PBS tree together, replacing resource
        /// assignments wherever the two match. A level matches when DefinitionName and Order are
        /// both equal, and only then are its activities processed. Children are examined even when
        /// the current level does not match, so deeper matches still receive assignments. The
        /// Activities and CostObjects wrappers of each visited XML cost object are dereferenced
        /// without a null check and must be present.
        /// </summary>
        private void AssignAssignmentsFromXml(TP.TPPbsCostObject inCO, WbsTreeNode wbsNode, PBSTreeBase pbsTB)
        {
            //check if the XML has activity assignments at this PBSCO level - then assign them if needed to the Tree CO
            if (inCO.DefinitionName == pbsTB.GetCO().DefinitionName && inCO.Order == pbsTB.GetCO().Order)
            {
                // Activity is null or empty when the cost object has no activities in the file. In
                // that case the method goes straight to the children.
                if (inCO.Activities.Activity != null && inCO.Activities.Activity.Count() > 0)
                {
                    List<TP.TPPbsActivity> explActs = new List<TP.TPPbsActivity>(inCO.Activities.Activity);
                    foreach (TP.TPPbsActivity act in explActs)
                    {
                        // Activities are paired by matching the XML activity's Name against the
                        // tree's definition names.
                        PBSTreeAct treeAct = pbsTB.GetCO().GetActivityByDefName(act.Name);

                        if (act.Resources != null && act.Resources.Resource != null && act.Resources.Resource.Count() > 0)
                        {
                            List<TP.TPPbsResource> explRes = new List<TP.TPPbsResource>(act.Resources.Resource);
                            foreach (TP.TPPbsResource res in explRes)
                            {
                                // Resources are paired by name within the matched activity. A name
                                // missing from the tree aborts the whole import, possibly after
                                // earlier resources were already updated.
                                PBSTreeResource treeRes = treeAct.GetResourceByName(res.Name);
                                if (treeRes == null)
                                    throw new Exception("Assignment in XML made for Resource not found in PBS");

                                CreateAssignmentsFromXml(res, wbsNode, treeRes);
                            }
                        }
                    }
                }
            }
            
            //look at children cost objects to apply assignments on - create a matching list using CO order
            if (inCO.CostObjects.CostObject != null && inCO.CostObjects.CostObject.Count() > 0)
            {
                // Each XML child is matched among the tree children by Order and DefinitionName
                // together.
                List<PBSTreeBase> pbsCOs = pbsTB.GetChildren();
                List<TP.TPPbsCostObject> xmlCOs = new List<TP.TPPbsCostObject>(inCO.CostObjects.CostObject);
                foreach (TP.TPPbsCostObject kidCO in xmlCOs)
                {
                    var findCO = pbsCOs.Where(q => q.GetCO().Order == kidCO.Order && q.GetCO().DefinitionName == kidCO.DefinitionName);
                    // Only an unambiguous match is followed. Zero or several candidates skip that
                    // XML child and its whole subtree without error.
                    if (findCO.Count() == 1)
                    {
                        PBSTreeBase findCOT = findCO.First();
                        if (findCOT == null)
                            throw new Exception("Assignments from XML file cannot be made: CostObject not cast properly");

                        AssignAssignmentsFromXml(kidCO, wbsNode, findCOT);
                    }
                }
            }
        }

        /// <summary>
        /// Replaces res's assignments with those listed for inRes in the XML, resolving each WBS
        /// element's full name and order from wbsNode by id. If the XML list is missing or empty,
        /// the resource ends up with no assignments.
        /// </summary>
        private void CreateAssignmentsFromXml(TP.TPPbsResource inRes, WbsTreeNode wbsNode, PBSTreeResource res)
        {
            // Cleared before the null checks, so existing assignments are discarded even when the
            // XML lists none.
            res.AssignmentElements.Clear();
            if (inRes.AssignmentElementList != null && inRes.AssignmentElementList.WbsAssignmentElement != null && inRes.AssignmentElementList.WbsAssignmentElement.Count() > 0)
            {
                List<TP.TPWbsAssignmentElement> xmlAssigns = new List<TP.TPWbsAssignmentElement>(inRes.AssignmentElementList.WbsAssignmentElement);
                foreach (TP.TPWbsAssignmentElement ele in xmlAssigns)
                {
                    PbsTreeWbsAssignmentElement newEle = new PbsTreeWbsAssignmentElement();
                    newEle.PercentLabor = ele.PercentLabor;
                    newEle.PercentNonLabor = ele.PercentNonLabor;
                    SetPbsTreeWbsAssignmentElementType(ref newEle, ele.Type);
                    // new Guid throws FormatException for a malformed id. An id absent from
                    // wbsNode is still stored, with whatever the two lookups return for it.
                    newEle.WbsElementId = new Guid(ele.WbsElementId);
                    newEle.WbsElementName = wbsNode.GetWbsFullNameById(newEle.WbsElementId);
                    newEle.WbsElementOrder = wbsNode.GetWbsOrder(newEle.WbsElementId);
                    // Hours greater than zero are kept only for activity assignments; for other
                    // types the value in the file is ignored.
                    if (newEle.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance
                        && ele.Hours > 0.0)
                        newEle.SpecifyHours(ele.Hours);
                    // Keyed by WBS element id, the same key that AddActivitiesToTPWbsCostObject
                    // iterates when saving.
                    res.AssignmentElements.Add(newEle.WbsElementId, newEle);
                }
            }
        }

        /// <summary>
        /// Maps the schema's assignment type onto the tree's enum: Activity becomes
        /// ActivityInstance and Resource becomes ResourceInstance. Any other value falls back to
        /// Undefined instead of throwing, and an Undefined type read here makes a later save throw
        /// in SetTPWbsAssignmentElementType.
        /// </summary>
        private void SetPbsTreeWbsAssignmentElementType(ref PbsTreeWbsAssignmentElement e, TP.TPWbsAssignmentType inType)
        {
            switch (inType)
            {
                case TP.TPWbsAssignmentType.CostObject:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject;
                    break;
                
                case TP.TPWbsAssignmentType.Global:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global;
                    break;

                case TP.TPWbsAssignmentType.Activity:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance;
                    break;

                case TP.TPWbsAssignmentType.Resource:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance;
                    break;

                default:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Undefined;
                    break;
            }
        }
                
        /// <summary>
        /// Creates one detached PBS cost object from its XML element, with its inputs, metrics,
        /// activities, resources and assignments, but without children. Ids are parsed from strings
        /// with new Guid, so a malformed TPId, UniqueId or nested id throws FormatException.
        /// wbsNode is used only further down, to resolve assignment names and orders.
        /// </summary>
        private PBSTreeCO GetNewPBSTreeCO(TP.TPPbsCostObject tpCO, WbsTreeNode wbsNode, LifeCylcleList lcList)
        {
            PBSTreeCO newCO = new PBSTreeCO(null);
            newCO.Id = new Guid(tpCO.TPId);
            newCO.UniqueId = new Guid(tpCO.UniqueId);
            newCO.Name = tpCO.Name;
            newCO.Order = tpCO.Order;
            newCO.Indent = tpCO.Indent;
            newCO.DefinitionName = tpCO.DefinitionName;
            newCO.EstimatedCost = tpCO.EstimatedCost;
            newCO.EstimatedCostLabor = 0;
            newCO.LaborRequirement = tpCO.LaborRequirement;
            newCO.LRAssigned = 0;
            newCO.Note = tpCO.Note;
            newCO.isParent = false; //don't know yet - set as leaf for now until you find out there are cos underneath 

            //Add any inputs
            List<PBSTreeInput> coInputs = new List<PBSTreeInput>();
            if (tpCO.Inputs != null && tpCO.Inputs.Input != null && tpCO.Inputs.Input.Count() > 0)
            {
                foreach (TP.TPPbsInput inp in tpCO.Inputs.Input)
                {
                    PBSTreeInput pbsInput = new PBSTreeInput();
                    pbsInput.Name = inp.Name;
                    pbsInput.DefinitionName = inp.Name;
                    pbsInput.InternalName = inp.Name;
                    pbsInput.Id = new Guid(inp.Id);
                    pbsInput.Unit = inp.Unit;
                    pbsInput.Value = inp.Value;
                    pbsInput.Note = inp.Note;
                    pbsInput.IsCurrencyType = inp.IsCurrencyType;
                    pbsInput.IsHoursType = inp.IsHoursType;
                    // Life-cycle flags are looked up in lcList by the cost object's InternalName
                    // and the input's name, so lcList is dereferenced for every input and must not
                    // be null.
                    pbsInput.IsLifeCycle = lcList.IsInputLifeCycle(newCO.InternalName, pbsInput.InternalName);
                    coInputs.Add(pbsInput);
                }
            }
            // An empty list is passed when the XML has no inputs.
            newCO.SetInputsList(coInputs);

            //Add any metrics
            List<PBSTreeMetric> coMetrics = new List<PBSTreeMetric>();
            if (tpCO.Metrics != null && tpCO.Metrics.Metric != null && tpCO.Metrics.Metric.Count() > 0)
            {
                foreach (TP.TPPbsMetric met in tpCO.Metrics.Metric)
                {
                    PBSTreeMetric pbsMetric = new PBSTreeMetric();
                    // The same FormatException rule applies to metric ids as to input ids.
                    pbsMetric.Id = new Guid(met.Id);
                    pbsMetric.Name = met.Name;
                    pbsMetric.DefinitionName = met.Name;
                    pbsMetric.InternalName = met.Name;
                    pbsMetric.Unit = met.Unit;
                    pbsMetric.Value = met.Value;
                    pbsMetric.IsCurrencyType = met.IsCurrencyType;
                    pbsMetric.IsHoursType = met.IsHoursType;
                    // Metrics use IsMetricLifeCycle with the same name pair, so lcList is needed
                    // here too whenever metrics are present.
                    pbsMetric.IsLifeCycle = lcList.IsMetricLifeCycle(newCO.InternalName, pbsMetric.InternalName);
                    coMetrics.Add(pbsMetric);
                }
            }
            newCO.SetMetrics(coMetrics);

            //Add activities from the definition and the resources inside the activities
            List<Guid> actOrder = new List<Guid>();
            // The dictionary sorts activities by GUID, so the XML order is kept separately in
            // actOrder. A duplicate activity id makes Add throw ArgumentException.
            SortedDictionary<Guid, PBSTreeAct> newActList = new SortedDictionary<Guid, PBSTreeAct>();
            
            if (tpCO.Activities != null && tpCO.Activities.Activity != null && tpCO.Activities.Activity.Count() > 0)
            {
                foreach (TP.TPPbsActivity tpAct in tpCO.Activities.Activity)
                {
                    // Each activity gets the cost object's Id, already parsed above, as its parent
                    // id.
                    PBSTreeAct newAct = GetNewPBSTreeAct(tpAct, newCO.Id, wbsNode);
                    actOrder.Add(newAct.Id); 
                    newActList.Add(newAct.Id, newAct);
                }
            }
            newCO.SetActList(newActList);
            newCO.SetActOrder(actOrder); 

            return newCO;
        }

        /// <summary>
        /// Builds an activity with its resources in XML order, recording the owning cost object's
        /// id as ParentId. The string mapper from the constructor is passed to each activity.
        /// </summary>
        private PBSTreeAct GetNewPBSTreeAct(TP.TPPbsActivity xmlAct, Guid parentId, WbsTreeNode wbsNode)
        {
            PBSTreeAct newAct = new PBSTreeAct(myStringMapper, null);
            newAct.Id = new Guid(xmlAct.Id);
            newAct.Name = xmlAct.Name;
            newAct.Order = xmlAct.Order;
            newAct.ParentId = parentId;
            newAct.EstimatedCost = xmlAct.EstimatedCost;
            newAct.EstimatedCostLabor = xmlAct.EstimatedCostLabor;
            newAct.LaborRequirement = xmlAct.LaborRequirement;

            List<PBSTreeResource> resources = new List<PBSTreeResource>();
            if (xmlAct.Resources != null && xmlAct.Resources.Resource != null && xmlAct.Resources.Resource.Count() > 0)
            {
                List<TP.TPPbsResource> actResources = new List<TP.TPPbsResource>(xmlAct.Resources.Resource);
                foreach (TP.TPPbsResource res in actResources)
                {
                    resources.Add(GetNewPBSTreeResource(res, wbsNode)); 
                }
            }
            newAct.myRes = resources;

            return newAct;
        }

        /// <summary>
        /// Builds a resource and its WBS assignments from XML. The amounts are decimals in the file
        /// and doubles in the tree, so the conversion can lose precision beyond about fifteen
        /// significant digits.
        /// </summary>
        private PBSTreeResource GetNewPBSTreeResource(TP.TPPbsResource xmlRes, WbsTreeNode wbsNode)
        {
            PBSTreeResource newRes = new PBSTreeResource(null);
            newRes.Name = xmlRes.Name;
            newRes.Id = new Guid(xmlRes.Id);
            SetPBSTreeResourceType(ref newRes, xmlRes.ResourceType);
            newRes.EstimatedCost = Convert.ToDouble(xmlRes.EstimatedCost);
            if (newRes.Type == PBSTreeResource.PBSTreeResourceType.Labor)
                newRes.LaborRequirement = Convert.ToDouble(xmlRes.LaborRequirement);

            SortedDictionary<Guid, PbsTreeWbsAssignmentElement> n_assignments = new SortedDictionary<Guid, PbsTreeWbsAssignmentElement>();
            
            //populate the assignment table from the xml element list
            if (xmlRes.AssignmentElementList != null && xmlRes.AssignmentElementList.WbsAssignmentElement != null &&
                xmlRes.AssignmentElementList.WbsAssignmentElement.Count() > 0)
            {
                // Same conversion as CreateAssignmentsFromXml, but it fills a fresh resource
                // instead of clearing an existing one. A null wbsNode makes the name lookup throw
                // when any assignment is present.
                List<TP.TPWbsAssignmentElement> xmlAssigns = new List<TP.TPWbsAssignmentElement>(xmlRes.AssignmentElementList.WbsAssignmentElement);
                foreach (TP.TPWbsAssignmentElement ele in xmlAssigns)
                {
                    PbsTreeWbsAssignmentElement nEle = new PbsTreeWbsAssignmentElement();
                    nEle.PercentLabor = ele.PercentLabor;
                    nEle.PercentNonLabor = ele.PercentNonLabor;
                    SetPbsTreeWbsAssignmentElementType(ref nEle, ele.Type);
                    
                    nEle.WbsElementId = new Guid(ele.WbsElementId);
                    nEle.WbsElementName = wbsNode.GetWbsFullNameById(nEle.WbsElementId);
                    nEle.WbsElementOrder = wbsNode.GetWbsOrder(nEle.WbsElementId);
                    if (nEle.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance &&
                        ele.Hours > 0.0)
                        nEle.SpecifyHours(ele.Hours);
                    newRes.AssignmentElements.Add(nEle.WbsElementId, nEle);
                }
            }

            return newRes;
        }

        /// <summary>
        /// Any schema value other than Labor, Material and OtherCost maps to Undefined.
        /// </summary>
        private void SetPBSTreeResourceType(ref PBSTreeResource r, TP.TPPbsResourceType rt)
        {
            switch (rt)
            {
                case TP.TPPbsResourceType.Labor:
                    r.Type = PBSTreeResource.PBSTreeResourceType.Labor;
                    break;

                case TP.TPPbsResourceType.Material:
                    r.Type = PBSTreeResource.PBSTreeResourceType.Material;
                    break;

                case TP.TPPbsResourceType.OtherCost:
                    r.Type = PBSTreeResource.PBSTreeResourceType.OtherCost;
                    break;

                default:
                    r.Type = PBSTreeResource.PBSTreeResourceType.Undefined;
                    break;
            }
        }

        /// <summary>
        /// The reverse of SetPbsTreeWbsAssignmentElementType, except that Undefined or any unmapped
        /// value throws rather than being written.
        /// </summary>
        private void SetTPWbsAssignmentElementType(ref TP.TPWbsAssignmentElement ele, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type)
        {
            switch (type)
            {
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject:
                    ele.Type = TP.TPWbsAssignmentType.CostObject;
                    break;
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global:
                    ele.Type = TP.TPWbsAssignmentType.Global;
                    break;
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance:
                    ele.Type = TP.TPWbsAssignmentType.Activity;
                    break;
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance:
                    ele.Type = TP.TPWbsAssignmentType.Resource;
                    break;
                default:
                    throw new Exception("Wbs Assignment Type not set"); 
            }
        }
        /// <summary>
        /// Unlike the assignment type, an unknown resource type does not throw; it is written as
        /// the schema's Undefined value.
        /// </summary>
        private void SetTPPbsResourceType(ref TP.TPPbsResource r, PBSTreeResource.PBSTreeResourceType type)
        {
            switch (type)
            {
                case PBSTreeResource.PBSTreeResourceType.Labor:
                    r.ResourceType = TP.TPPbsResourceType.Labor;
                    break;

                case PBSTreeResource.PBSTreeResourceType.Material:
                    r.ResourceType = TP.TPPbsResourceType.Material;
                    break;

                case PBSTreeResource.PBSTreeResourceType.OtherCost:
                    r.ResourceType = TP.TPPbsResourceType.OtherCost;
                    break;

                default:
                    r.ResourceType = TP.TPPbsResourceType.Undefined;
                    break;
            }
        }

        /// <summary>
        /// Does nothing for this schema version; the method returns without writing any file.
        /// </summary>
        public void CreateAndSavetpMapFileforBelroTix(string fullPath)
        {
        }

        /// <summary>
        /// Always throws for this version and points callers at a newer handler.
        /// </summary>
        public void CreateLaunchingTPMapFile(LaunchInfo.LaunchMode lauchMode, string tempTPMapFile, string targetPath)
        {
            throw new Exception("Use newer version of XMLHandler");
        }

        /// <summary>
        /// Returns string.Empty for any project name; no XML is generated.
        /// </summary>
        public string GetEmptyPbsWbsXml(string projName)
        {
            return string.Empty;
        }

        /// <summary>
        /// Not supported by this version; always throws NotSupportedException.
        /// </summary>
        public void AddAssignmentsToExistingWbsPBSFromFile(ref PBSTreeNode pbsNode, WbsTreeNode wbsNode, string fileName, string appPath, SortedDictionary<Guid, Guid> wbsIdMap)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Not supported by this version; always throws NotSupportedException with the method's
        /// name in the message.
        /// </summary>
        public void CreateTPMapforBelroTixExport(string projName, Guid projId, string currencySymbol, WbsTreeNode wbsNode, PBSTreeNode pbsNode, List<List<string>> resultData, LaunchInfo li, string fileName)
        {
            throw new NotSupportedException("CreateTPMapforBelroTixExport not supported");
        }

        /// <summary>
        /// Does not read xml at all; it always returns an empty name and Guid.Empty.
        /// </summary>
        public void GetProjectNameandId(out string projName, out Guid projId, string xml)
        {
            projName = string.Empty;
            projId = Guid.Empty;
        }
    }
}
