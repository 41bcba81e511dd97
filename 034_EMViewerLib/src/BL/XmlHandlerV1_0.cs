/*
 * Converts between the program's WBS and PBS trees and a version 1.0 XML file. Reading validates
 * the file against the TPWbsV1_0.xsd schema in the application folder and deserializes it into the
 * TP* classes. It then walks those classes depth first to build WbsTreeNode/WbsTreeLeaf and
 * PBSTreeNode/PBSTreeLeaf objects. Writing does the reverse, turning the domain trees into TP*
 * objects and serializing them over the target file. On load the WBS tree is built before any PBS
 * work, because assignment elements resolve their display names by searching that WBS tree by
 * GUID.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Diagnostics;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using EMViewerLib.Domain;
using LaunchPadUtility;
using LaunchPadUtility.XMLSchemaV1_0;
using Utility = EMViewerLib.Domain.Utility;

namespace EMViewerLib.BL
{
    /// <summary>
    /// Implements IXmlHandler for the version 1.0 layout, in which a TPWbs document holds a WBS
    /// master list and a PBS cost-object list. The readers here use only the first entry of each
    /// list, and SaveFullXmlToFile writes at most one.
    /// </summary>
    class XmlHandlerV1_0 : IXmlHandler
    {
        /// <summary>
        /// Handed to the constructor of every PBSTreeAct that GetNewPBSTreeAct creates; no other
        /// method here reads it.
        /// </summary>
        IStringMapper myStringMapper;

        /// <summary>
        /// Stores the mapper as given; it is not checked for null here and reaches each activity
        /// built during a load.
        /// </summary>
        public XmlHandlerV1_0(IStringMapper sm)
        {
            myStringMapper = sm;
        }

        #region IXmlHandler methods

        /// <summary>
        /// Loads the WBS tree from the file named by xml and copies the saved WBS assignments onto
        /// the activities of the existing pbsNode. pbsNode is changed in place; the returned WBS
        /// tree is newly built.
        /// </summary>
        public WbsTreeNode FillWbsNodeFromXml(PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol)
        {
            return InternalFillWbsNodeFromXml(pbsNode, xml, appPath, out currencySymbol, true);
        }

        /// <summary>
        /// Loads only the WBS tree and leaves pbsNode untouched. The PBS cost-object container must
        /// still be present, because InternalFillWbsNodeFromXml reads its first entry before it
        /// tests addAssignments.
        /// </summary>
        public WbsTreeNode FillWbsNodeFromXmlNoAssignment(PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol)
        {
            return InternalFillWbsNodeFromXml(pbsNode, xml, appPath, out currencySymbol, false);
        }

        /// <summary>
        /// Builds the WBS tree from the first master-list element. Unlike FillWbsAndPbsNodeFromXml,
        /// it does not check for empty lists: First() throws InvalidOperationException when
        /// WbsMasterList is empty, and an empty PBSCostObjects fails only when addAssignments is true.
        /// </summary>
        private WbsTreeNode InternalFillWbsNodeFromXml(PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol, bool addAssignments)
        {
            string errMessage = String.Empty;
            // This empty instance is replaced through the ref parameter by the deserialized
            // document.
            TPWbs tpWbs = new TPWbs();

            // Make sure the results are deserialized and validated
            if (!DeserializeAndValidateWbsXml(ref tpWbs, xml, out errMessage, appPath))
                throw new Exception(String.Format("Invalid XML: {0}", errMessage));

            // Create WbsTreeNode from root 
            WbsTreeElement tempEle = new WbsTreeElement();

            // Take the first wbs from the master list and start building.
            TPWbsElement tpWbsElement = tpWbs.WbsMasterList.WbsElement.First();
            tempEle.Indent = tpWbsElement.Indent;
            // Only the root name is cut at the delimiter: a root saved as A, then the delimiter,
            // then B shows as A. Child names copied in GetNewWbsTreeNode and GetNewWbsTreeLeaf are
            // kept whole.
            if (tpWbsElement.Name.Contains(Utility.GetDelimiter()))
            {
                string[] nameParts = Regex.Split(tpWbsElement.Name, Utility.GetDelimiter());
                tempEle.Name = nameParts[0];
            }
            else
            {
                tempEle.Name = tpWbsElement.Name;
            }
            tempEle.WbsId = tpWbsElement.Id;
            tempEle.Order = tpWbsElement.Order;
            // new Guid throws when UniqueId is missing or is not a GUID string, so one bad id
            // stops the whole load.
            tempEle.UniqueId = new Guid(tpWbsElement.UniqueId);

            WbsTreeNode wbsRoot = new WbsTreeNode(tempEle);

            // Recursivley build the wbs tree
            BuildWbsTree(wbsRoot, tpWbsElement);

            // Add assignments
            TPPbsCostObject tpMasterCO = tpWbs.PBSCostObjects.CostObject.FirstOrDefault();
            // The WBS tree must be complete before this call, because each restored assignment
            // resolves its WbsElementName through wbsRoot.GetWbsFullNameById.
            if (addAssignments == true)
                AssignAssignmentsFromXml(tpMasterCO, wbsRoot, pbsNode);

            // The currency symbol comes from the document root whatever addAssignments is.
            currencySymbol = tpWbs.CurrencySymbol;

            return wbsRoot;
        }

        /// <summary>
        /// Builds both trees from the file, each one optional. An absent or empty WBS master list
        /// or PBS list leaves that out parameter null instead of throwing. lcList decides which
        /// inputs and metrics are flagged as life-cycle values.
        /// </summary>
        public void FillWbsAndPbsNodeFromXml(out WbsTreeNode outWbsTreeNode,
                                             out PBSTreeNode outPbsTreeNode,
                                             out string currencySymbol,
                                             string xml,
                                             string appPath,
                                             LifeCylcleList lcList)
        {
            string errMessage = String.Empty;
            TPWbs tpWbs = new TPWbs();

            // Make sure the results are deserialized and validated
            if (!DeserializeAndValidateWbsXml(ref tpWbs, xml, out errMessage, appPath))
                throw new Exception(String.Format("Invalid XML: {0}", errMessage));

            WbsTreeNode wbsRoot = null;
            PBSTreeNode pbsRoot = null;

            // Together the three tests cover a missing container, a null array and an empty array;
            // only then is First safe to call.
            if (tpWbs.WbsMasterList != null &&
                tpWbs.WbsMasterList.WbsElement != null &&
                tpWbs.WbsMasterList.WbsElement.Count() > 0)
            {
                // Create WbsTreeNode from root 
                WbsTreeElement tempEle = new WbsTreeElement();

                // Take the first wbs from the master list and start building.
                TPWbsElement tpWbsElement = tpWbs.WbsMasterList.WbsElement.First();
                tempEle.Indent = tpWbsElement.Indent;

                // Same root-name trimming as in InternalFillWbsNodeFromXml, so both load paths
                // show the root the same way.
                if (tpWbsElement.Name.Contains(Utility.GetDelimiter()))
                {
                    string[] nameParts = Regex.Split(tpWbsElement.Name, Utility.GetDelimiter());
                    tempEle.Name = nameParts[0];
                }
                else
                {
                    tempEle.Name = tpWbsElement.Name;
                }
                tempEle.WbsId = tpWbsElement.Id;
                tempEle.Order = tpWbsElement.Order;
                tempEle.UniqueId = new Guid(tpWbsElement.UniqueId);

                wbsRoot = new WbsTreeNode(tempEle);

                // Recursively build the wbs tree
                BuildWbsTree(wbsRoot, tpWbsElement);
            }

            // The PBS side is read after the WBS tree because activity assignments look up their
            // names in wbsRoot. wbsRoot is null when the file had no WBS elements.
            if (tpWbs.PBSCostObjects != null &&
                tpWbs.PBSCostObjects.CostObject != null &&
                tpWbs.PBSCostObjects.CostObject.Count() > 0)
            {
                // Take the first PBS from the master list and start building.
                TPPbsCostObject tpMasterCO = tpWbs.PBSCostObjects.CostObject.First();

                // Create root from the First PBSTreeCO
                pbsRoot = new PBSTreeNode(GetNewPBSTreeCO(tpMasterCO, wbsRoot, lcList), null);

                // Recursivley build the pbs tree
                BuildPbsTree(pbsRoot, wbsRoot, tpMasterCO, lcList);
            }

            outWbsTreeNode = wbsRoot;
            outPbsTreeNode = pbsRoot;
            currencySymbol = tpWbs.CurrencySymbol;
        }

        public SortedDictionary<string, PbsTreeWbsAssignmentElement> GetGenericAssignments(string xml, string appPath, LifeCylcleList lcList)
        {
            return null;
        }
        #endregion

        #region Helper methods
        /// <summary>
        /// Rebuilds wbsNode's children from tpWbsElement depth first, in file order. An element
        /// with at least one child becomes a WbsTreeNode filled by a recursive call, and an element
        /// with none becomes a WbsTreeLeaf. For example, a root with children A (which has child
        /// A1) and B gives Node(root) holding Node(A) with Leaf(A1), then Leaf(B).
        /// </summary>
        private void BuildWbsTree(WbsTreeNode wbsNode, TPWbsElement tpWbsElement)
        {
            // Clearing first means a node that arrives with children ends up holding only the
            // children read from the XML.
            wbsNode.GetChildren().Clear();

            // WbsElements must be non-null, or the List constructor and the child test throw. A
            // childless element reads back with a null array, which counts as empty.
            List<TPWbsElement> kids = new List<TPWbsElement>(tpWbsElement.WbsElements.WbsElement ?? new TPWbsElement[0]);

            List<WbsTreeBase> wbsBaseChildren = new List<WbsTreeBase>();

            foreach (TPWbsElement tp in kids)
            {
                if (tp.WbsElements.WbsElement != null &&
                    tp.WbsElements.WbsElement.Count() > 0)
                {
                    // decend down depth first
                    WbsTreeNode newWbsNode = GetNewWbsTreeNode(tp);
                    BuildWbsTree(newWbsNode, tp);
                    // A child node is attached only after its own subtree has been built by the
                    // recursive call above.
                    wbsNode.GetChildren().Add(newWbsNode);
                }
                else
                {
                    WbsTreeLeaf leaf = GetNewWbsTreeLeaf(tp);
                    wbsNode.GetChildren().Add(leaf);
                }
            }
        }

        /// <summary>
        /// Copies the element's fields into a WbsTreeElement for an inner node; unlike the root,
        /// the name is taken whole.
        /// </summary>
        private WbsTreeNode GetNewWbsTreeNode(TPWbsElement tpEle)
        {
            WbsTreeElement temp = new WbsTreeElement();
            temp.Indent = tpEle.Indent;
            temp.Name = tpEle.Name;
            temp.WbsId = tpEle.Id;
            temp.Order = tpEle.Order;
            temp.UniqueId = new Guid(tpEle.UniqueId);
            WbsTreeNode newnode = new WbsTreeNode(temp);

            return newnode;
        }

        /// <summary>
        /// Makes the same copy as GetNewWbsTreeNode but returns a leaf; both throw from new Guid
        /// when UniqueId is malformed.
        /// </summary>
        private WbsTreeLeaf GetNewWbsTreeLeaf(TPWbsElement tpEle)
        {
            WbsTreeElement temp = new WbsTreeElement();
            temp.Indent = tpEle.Indent;
            temp.Name = tpEle.Name;
            temp.WbsId = tpEle.Id;
            temp.Order = tpEle.Order;
            temp.UniqueId = new Guid(tpEle.UniqueId);
            WbsTreeLeaf newLeaf = new WbsTreeLeaf(temp);

            return newLeaf;
        }

        /// <summary>
        /// Mirrors BuildWbsTree for cost objects, except that a missing CostObjects container
        /// counts as having no children instead of throwing. Every cost object in the subtree is
        /// converted with the same wbsNode, the WBS root, so assignment names anywhere resolve
        /// against the whole WBS.
        /// </summary>
        private void BuildPbsTree(PBSTreeNode pbsNode, WbsTreeNode wbsNode, TPPbsCostObject xmlCO, LifeCylcleList lcList)
        {
            pbsNode.GetChildren().Clear();

            // A childless cost object returns right after the clear, so a node built from it keeps
            // an empty child list.
            if (xmlCO.CostObjects == null ||
                xmlCO.CostObjects.CostObject == null ||
                xmlCO.CostObjects.CostObject.Count() == 0)
                return;

            List<TPPbsCostObject> xmlMasterKids = new List<TPPbsCostObject>(xmlCO.CostObjects.CostObject);

            foreach (TPPbsCostObject tp in xmlMasterKids)
            {
                // The leaf or node choice depends only on whether the saved cost object has child
                // cost objects; its activities, inputs and metrics play no part.
                if (tp.CostObjects == null ||
                    tp.CostObjects.CostObject == null ||
                    tp.CostObjects.CostObject.Count() == 0)
                {
                    // We're at a leaf
                    PBSTreeCO newCO = GetNewPBSTreeCO(tp, wbsNode, lcList);
                    PBSTreeLeaf newPBSLeaf = new PBSTreeLeaf(newCO, null);
                    pbsNode.GetChildren().Add(newPBSLeaf);
                }
                else
                {
                    // decend down depth first
                    PBSTreeCO newCO = GetNewPBSTreeCO(tp, wbsNode, lcList);
                    PBSTreeNode newPBSNode = new PBSTreeNode(newCO, null);

                    // The new node's children are filled by this recursive call before the node is
                    // attached to its parent.
                    BuildPbsTree(newPBSNode, wbsNode, tp, lcList);
                    pbsNode.GetChildren().Add(newPBSNode);
                }
            }
        }
        #endregion

        #region Deserialization
        /// <summary>
        /// Reads the file named by fileName through a schema-validating reader and deserializes it
        /// into curWbs. XmlReader.Create treats the string as a path or URI, so the xml arguments
        /// passed by callers are file locations, not XML text. Validation warnings make the method
        /// return false with a message. A validation error is instead rethrown after
        /// deserialization, by which time curWbs has already been replaced.
        /// </summary>
        public static bool DeserializeAndValidateWbsXml(ref TPWbs curWbs, string fileName, out string validateMessage, string appPath)
        {
            string errMessage = String.Empty;
            bool success = true;
            System.Exception firstException = null;
            XmlSchemaSet schemaValidator = new XmlSchemaSet();
            // appPath is joined by plain concatenation, so it must end with a directory separator.
            // XmlSchemaSet.Add loads the schema immediately and throws if it cannot be read.
            schemaValidator.Add(null, appPath + "TPWbsV1_0.xsd");

            XmlReaderSettings xmlSettings = new XmlReaderSettings();
            xmlSettings.Schemas = schemaValidator;
            xmlSettings.ValidationType = ValidationType.Schema;
            // ReportValidationWarnings sends warnings to the handler, where they count as failure.
            // ProcessIdentityConstraints enforces any key, keyref and unique constraints the
            // schema declares.
            xmlSettings.ValidationFlags = XmlSchemaValidationFlags.ReportValidationWarnings | XmlSchemaValidationFlags.ProcessIdentityConstraints;
            // The lambda captures success, errMessage and firstException from this method. Each
            // event overwrites errMessage, so only the last message survives.
            xmlSettings.ValidationEventHandler += (sender, args) =>
            {
                if (args.Severity == XmlSeverityType.Warning)
                {
                    success = false;
                    errMessage = args.Message;
                }
                else
                {
                    // Only the first error's exception is kept for the rethrow; later errors still
                    // overwrite errMessage.
                    if (firstException == null)
                    {
                        firstException = args.Exception;
                    }
                    success = false;
                    errMessage = args.Exception.ToString();
                }
            };

            XmlSerializer xs;

            // Validation events fire during Deserialize, as the serializer pulls nodes through the
            // validating reader. The using block disposes the reader and its file handle even when
            // Deserialize throws.
            using (XmlReader xr = XmlReader.Create(fileName, xmlSettings))
            {
                xs = new XmlSerializer(typeof(TPWbs));
                curWbs = (TPWbs)xs.Deserialize(xr);
            }
            if (firstException != null)
            {
                // Rethrowing after the reader is closed turns a schema error into an exception
                // instead of a false result. As a result, callers see false only for warnings, and
                // they then throw their own Invalid XML exception.
                throw firstException;
            }
            
            validateMessage = errMessage;
            return success;
        }
        #endregion

        #region Serialization

        /// <summary>
        /// Overwrites fileName with UTF-8 text that includes a byte-order mark. A null tree is
        /// written as an empty array, which FillWbsAndPbsNodeFromXml reads back as a null tree but
        /// InternalFillWbsNodeFromXml cannot load for the WBS tree, or for the PBS tree when
        /// assignments are requested.
        /// </summary>
        public void SaveFullXmlToFile(string projName,
                    Guid projId,
                    string currencySymbol,
                    WbsTreeNode wbsNode,
                    PBSTreeNode pbsNode,
                    List<List<string>> resultData,
                    LaunchInfo li,
                    string fileName)
        {
            // Initialize the wbs to serialize
            TPWbs wbs = new TPWbs();
            // Project name, id and currency symbol go on the document root; the id is written in
            // the default hyphenated Guid format.
            wbs.Name = projName;
            wbs.Id = projId.ToString();
            wbs.CurrencySymbol = currencySymbol;

            // Initialize the WBS master list.
            wbs.WbsMasterList = new TPWbsMasterList();

            // Build out the tree
            if (wbsNode != null)
            {
                // Only the root goes into the master list; the rest of the tree is nested inside
                // it by BuildWbsXmlTree.
                TPWbsElement tpwbsroot = BuildWbsXmlTree(wbsNode);
                wbs.WbsMasterList = new TPWbsMasterList();
                wbs.WbsMasterList.WbsElement = new TPWbsElement[] { tpwbsroot };
            }
            else
            {
                wbs.WbsMasterList.WbsElement = new TPWbsElement[0];
            }

            // Initialize the PBS master list.
            wbs.PBSCostObjects = new TPPbsCostObjects();

            if (pbsNode != null)
            {
                // The PBS root is likewise the single entry of the cost-object list, with its
                // whole subtree nested inside it.
                TPPbsCostObject tproot = BuildPbsFullXmlTree(pbsNode);
                wbs.PBSCostObjects = new TPPbsCostObjects();
                wbs.PBSCostObjects.CostObject =
                    new TPPbsCostObject[] { tproot };
            }
            else
            {
                wbs.PBSCostObjects.CostObject = new TPPbsCostObject[0];
            }

            XmlSerializer xs = new XmlSerializer(wbs.GetType());
            // The false append argument makes StreamWriter truncate an existing file instead of
            // adding to it.
            StreamWriter sw = new StreamWriter(fileName, false, System.Text.Encoding.UTF8);
            xs.Serialize(sw, wbs);
            sw.Flush();
            sw.Close();
        }

        /// <summary>
        /// Converts a WBS node and, recursively, its non-null children into TPWbsElement objects in
        /// child-list order. Null entries in the child list are skipped and leave no gap in the
        /// output.
        /// </summary>
        private TPWbsElement BuildWbsXmlTree(WbsTreeBase wbsNode)
        {
            TPWbsElement tpWe = new TPWbsElement();
            tpWe.Id = wbsNode.Id;
            tpWe.Indent = wbsNode.Indent;
            tpWe.Name = wbsNode.Name;
            tpWe.Order = wbsNode.Order;
            tpWe.UniqueId = wbsNode.UniqueId.ToString();

            List<TPWbsElement> wbsTemp = new List<TPWbsElement>();
            foreach (WbsTreeBase wb in wbsNode.GetChildren())
            {
                if (wb != null)
                {
                    wbsTemp.Add(BuildWbsXmlTree(wb));
                }
            }
            // WbsElements is set on every element, and leaves get an empty array. BuildWbsTree
            // dereferences that container for every element when the file is read back.
            if (wbsTemp.Count() > 0)
            {
                tpWe.WbsElements = new TPWbsElements();
                tpWe.WbsElements.WbsElement = wbsTemp.ToArray();
            }
            else
            {
                tpWe.WbsElements = new TPWbsElements();
                TPWbsElement[] eles = new TPWbsElement[0];
                tpWe.WbsElements.WbsElement = eles;
            }

            return tpWe;
        }

        /// <summary>
        /// Converts one PBS node and its whole subtree, depth first, into TPPbsCostObject. Inputs,
        /// metrics, activities and child cost objects are always written as arrays, empty when the
        /// node has none, so the reader finds empty lists rather than missing containers.
        /// </summary>
        private TPPbsCostObject BuildPbsFullXmlTree(PBSTreeBase pbsNode)
        {
            TPPbsCostObject tpCO = new TPPbsCostObject();
            // GetCO gives the cost-object data for nodes and leaves alike, since the parameter is
            // the common base type.
            PBSTreeCO dmCO = pbsNode.GetCO();

            // Common PBS tree items
            tpCO.DefinitionName = dmCO.DefinitionName;
            tpCO.Indent = dmCO.Indent;
            tpCO.Name = dmCO.Name;
            tpCO.Order = dmCO.Order;
            // The cost object's Id goes into TPId, which GetNewPBSTreeCO parses back into Id.
            tpCO.TPId = dmCO.Id.ToString();
            tpCO.UniqueId = dmCO.UniqueId.ToString();
            tpCO.Note = dmCO.Note;
            tpCO.EstimatedCost = dmCO.EstimatedCost;
            tpCO.LaborRequirement = dmCO.LaborRequirement;

            // Add Activities
            AddActivitiesToTPWbsCostObject(ref tpCO, dmCO);

            // Add Inputs
            List<TPPbsInput> curPbsInputs = new List<TPPbsInput>();
            List<PBSTreeInput> inputs = dmCO.GetInputs();

            // The reader fills Name, DefinitionName and InternalName from the single saved Name,
            // so only Name is written here.
            foreach (PBSTreeInput input in inputs)
            {
                TPPbsInput tpPbsInput = new TPPbsInput();
                tpPbsInput.Id = input.Id.ToString();
                tpPbsInput.Name = input.Name;
                tpPbsInput.Value = input.Value;
                tpPbsInput.Unit = input.Unit;
                tpPbsInput.Note = input.Note;
                tpPbsInput.IsCurrencyType = input.IsCurrencyType;
                tpPbsInput.IsHoursType = input.IsHoursType;
                curPbsInputs.Add(tpPbsInput);
            }
            tpCO.Inputs = new TPPbsInputs();
            tpCO.Inputs.Input = curPbsInputs.ToArray();

            // Add Metrics
            List<TPPbsMetric> curPbsMetrics = new List<TPPbsMetric>();
            List<PBSTreeMetric> metrics = dmCO.GetMetrics();

            // Metrics are copied like inputs but have no note field.
            foreach (PBSTreeMetric met in metrics)
            {
                TPPbsMetric newMetric = new TPPbsMetric();
                newMetric.Id = met.Id.ToString();
                newMetric.Name = met.Name;
                newMetric.Unit = met.Unit;
                newMetric.Value = met.Value;
                newMetric.IsCurrencyType = met.IsCurrencyType;
                newMetric.IsHoursType = met.IsHoursType;
                curPbsMetrics.Add(newMetric);
            }
            tpCO.Metrics = new TPPbsMetrics();
            tpCO.Metrics.Metric = curPbsMetrics.ToArray();

            // Recurse into the child cost objects
            List<TPPbsCostObject> curPBSKid = new List<TPPbsCostObject>();
            // Each child is written with its own full subtree, so the result covers all of
            // pbsNode's descendants.
            foreach (PBSTreeBase kidPBS in pbsNode.GetChildren())
                curPBSKid.Add(BuildPbsFullXmlTree(kidPBS));

            TPPbsCostObjects curkid = new TPPbsCostObjects();
            curkid.CostObject = curPBSKid.ToArray();
            tpCO.CostObjects = curkid;

            return tpCO;
        }

        /// <summary>
        /// Writes the activities in the order GetAllActivitiesInOrder returns, which
        /// GetNewPBSTreeCO keeps in its act-order list on load. Each activity is written together
        /// with its resources.
        /// </summary>
        private void AddActivitiesToTPWbsCostObject(ref TPPbsCostObject tpCO, PBSTreeCO co)
        {
            List<TPPbsActivity> curPbsActCo = new List<TPPbsActivity>();


            foreach (PBSTreeAct ta in co.GetAllActivitiesInOrder())
            {
                TPPbsActivity newActivity = new TPPbsActivity();
                newActivity.EstimatedCost = ta.EstimatedCost;
                newActivity.EstimatedCostLabor = ta.EstimatedCostLabor;
                newActivity.Id = ta.Id.ToString();
                newActivity.LaborRequirement = ta.LaborRequirement;
                newActivity.Name = ta.Name;
                newActivity.Order = ta.Order;

                // Process Assignments
                List<TPWbsAssignmentElement> wbsAssignmentrEleArr = new List<TPWbsAssignmentElement>();

                // Fix Assignment list
                newActivity.AssignmentElementList = new TPWbsAssignmentElementList();
                // wbsAssignmentrEleArr receives no entries, so every activity is written with an
                // empty assignment-element array. On load, GetNewPBSTreeResource therefore gives
                // those resources no assignments.
                newActivity.AssignmentElementList.WbsAssignmentElement = wbsAssignmentrEleArr.ToArray();

                // Add Resources
                newActivity.Resources = new TPPbsResources();
                List<TPPbsResource> curPbsRes = new List<TPPbsResource>();

                // Resources are written in myRes order. Convert.ToDecimal throws OverflowException
                // for a double that is NaN, infinite or outside decimal's range.
                foreach (PBSTreeResource dmRes in ta.myRes)
                {
                    TPPbsResource newResource = new TPPbsResource();
                    newResource.Name = dmRes.Name;
                    newResource.Id = dmRes.Id.ToString();
                    newResource.EstimatedCost = Convert.ToDecimal(dmRes.EstimatedCost);
                    SetTPPbsResourceType(ref newResource, dmRes.Type);

                    // LaborRequirement is written only for labor resources; the others keep the
                    // TPPbsResource default.
                    if (newResource.ResourceType == TPPbsResourceType.Labor)
                        newResource.LaborRequirement = Convert.ToDecimal(dmRes.LaborRequirement);

                    // Resource assignments are not saved

                    curPbsRes.Add(newResource);
                }

                newActivity.Resources.Resource = curPbsRes.ToArray();

                curPbsActCo.Add(newActivity);
            }

            // Activities is always set, even when the cost object has none, so the reader's null
            // checks see an empty array.
            tpCO.Activities = new TPPbsActivities();
            tpCO.Activities.Activity = curPbsActCo.ToArray();
        }

        #endregion

        #region Assignment Methods

        /// <summary>
        /// Walks the saved cost-object tree and the live PBS tree together, pairing nodes by
        /// DefinitionName and Order rather than by id. Activities of a matched pair get their
        /// assignments. Recursion into children continues even when the current pair did not match.
        /// </summary>
        private void AssignAssignmentsFromXml(TPPbsCostObject inCO, WbsTreeNode wbsNode, PBSTreeBase pbsTB)
        {
            // If TPCO and PBSCO match up
            if (inCO.DefinitionName == pbsTB.GetCO().DefinitionName &&
                inCO.Order == pbsTB.GetCO().Order)
            {
                // Make Assignments on activities
                if (inCO.Activities.Activity != null &&
                    inCO.Activities.Activity.Count() > 0)
                {
                    List<TPPbsActivity> kidsA = new System.Collections.Generic.List<TPPbsActivity>(inCO.Activities.Activity);
                    foreach (TPPbsActivity tp in kidsA)
                    {
                        // The saved activity's Name is looked up as a definition name on the live
                        // cost object.
                        PBSTreeAct pbsAct = pbsTB.GetCO().GetActivityByDefName(tp.Name);
                        CreateAssignmentsFromXml(tp, wbsNode, pbsAct);
                    }
                }
            }

            // recurse down the kid list to fill in other assignements
            if (inCO.CostObjects.CostObject != null &&
                inCO.CostObjects.CostObject.Count() > 0)
            {
                List<PBSTreeBase> kidsPBS = pbsTB.GetChildren();

                List<TPPbsCostObject> kids = new System.Collections.Generic.List<TPPbsCostObject>(inCO.CostObjects.CostObject);
                foreach (TPPbsCostObject kidCO in kids)
                {
                    // A saved child is paired with the live child whose Order and DefinitionName
                    // both match. For example, live children (Pump, 1), (Pump, 2) and (Valve, 1)
                    // with saved child (Pump, 2) give exactly one match, and recursion continues
                    // there.
                    IEnumerable<PBSTreeBase> list = from q in kidsPBS
                                                    where q.GetCO().Order == kidCO.Order &&
                                                          q.GetCO().DefinitionName == kidCO.DefinitionName
                                                    select q;

                    // Zero or several matches skip that saved child and its whole subtree, so
                    // those live branches keep whatever assignments they already had.
                    if (list.Count<PBSTreeBase>() == 1)
                    {
                        PBSTreeBase kid = list.First<PBSTreeBase>();

                        if (kid == null)
                            throw new Exception("Assignments from XML file cannot be made: CostObject not cast properly");

                        AssignAssignmentsFromXml(kidCO, wbsNode, kid);
                    }
                }
            }
        }

        /// <summary>
        /// Replaces the assignments of every resource on one live activity with those saved on the
        /// matching XML activity. The clear runs before the emptiness test, so a saved activity
        /// with no assignment elements leaves all its resources unassigned.
        /// </summary>
        private void CreateAssignmentsFromXml(TPPbsActivity inAct, WbsTreeNode wbsNode, PBSTreeAct act)
        {
            foreach (PBSTreeResource res in act.myRes)
            {
                res.ClearAssignments();
            }

            if (inAct.AssignmentElementList != null &&
                inAct.AssignmentElementList.WbsAssignmentElement != null &&
                inAct.AssignmentElementList.WbsAssignmentElement.Count() > 0)
            {
                List<TPWbsAssignmentElement> xmlAsmts = new System.Collections.Generic.List<TPWbsAssignmentElement>(inAct.AssignmentElementList.WbsAssignmentElement);
                foreach (TPWbsAssignmentElement asmnt in xmlAsmts)
                {
                    // One element is built per saved assignment, and the same instance is added to
                    // every resource below, so it is shared among them. GetNewPBSTreeResource
                    // instead builds a separate instance for each resource.
                    PbsTreeWbsAssignmentElement pbsAsmnt = new PbsTreeWbsAssignmentElement();
                    pbsAsmnt.PercentLabor = asmnt.PercentLabor;
                    pbsAsmnt.PercentNonLabor = asmnt.PercentNonLabor;
                    SetPbsTreeWbsAssignmentElementType(ref pbsAsmnt, asmnt.Type);
                    // WbsElementId must parse as a GUID; its display name is then found by
                    // searching the WBS tree built earlier in the load.
                    pbsAsmnt.WbsElementId = new Guid(asmnt.WbsElementId);
                    pbsAsmnt.WbsElementName = wbsNode.GetWbsFullNameById(pbsAsmnt.WbsElementId);

                    // Hours are applied only to activity-instance assignments with a positive
                    // value. Zero or negative hours leave the element without specified hours.
                    if (pbsAsmnt.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance &&
                        asmnt.Hours > 0)
                        pbsAsmnt.SpecifyHours(asmnt.Hours);

                    foreach (PBSTreeResource resA in act.myRes)
                    {
                        resA.AssignmentElements.Add(pbsAsmnt.WbsElementId, pbsAsmnt);
                    }
                }
            }
        }

        /// <summary>
        /// Maps the file's assignment types to the domain ones: All becomes CostObject, Single
        /// becomes Global, and SingleActivityInstance becomes ActivityInstance. Any other value
        /// becomes Undefined rather than failing.
        /// </summary>
        private void SetPbsTreeWbsAssignmentElementType(ref PbsTreeWbsAssignmentElement e, TPWbsAssignmentType inType)
        {
            switch (inType)
            {
                case TPWbsAssignmentType.All:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject;
                    break;
                case TPWbsAssignmentType.Single:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global;
                    break;
                case TPWbsAssignmentType.SingleActivityInstance:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance;
                    break;
                default:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Undefined;
                    break;
            }
        }
        #endregion

        #region PBSTreeClasses Methods

        /// <summary>
        /// Converts one saved cost object, without its children, into a PBSTreeCO. Scalar fields
        /// are copied, EstimatedCostLabor and LRAssigned start at zero, isParent is false, and
        /// inputs, metrics and activities are rebuilt. A missing or empty list produces an empty
        /// collection.
        /// </summary>
        private PBSTreeCO GetNewPBSTreeCO(TPPbsCostObject tpCO, WbsTreeNode wbsNode, LifeCylcleList lcList)
        {
            PBSTreeCO temp = new PBSTreeCO(null);
            temp.Id = new Guid(tpCO.TPId);
            temp.UniqueId = new Guid(tpCO.UniqueId);
            temp.Name = tpCO.Name;
            temp.Order = tpCO.Order;
            temp.Indent = tpCO.Indent;
            temp.DefinitionName = tpCO.DefinitionName;
            temp.EstimatedCost = tpCO.EstimatedCost;
            temp.EstimatedCostLabor = 0;
            temp.LaborRequirement = tpCO.LaborRequirement;
            temp.LRAssigned = 0.0;
            temp.Note = tpCO.Note;
            temp.isParent = false;

            // Add Inputs
            List<PBSTreeInput> curPBSInputs = new List<PBSTreeInput>();
            if (tpCO.Inputs != null &&
                tpCO.Inputs.Input != null &&
                tpCO.Inputs.Input.Count() > 0)
            {
                foreach (TPPbsInput tpInput in tpCO.Inputs.Input)
                {
                    PBSTreeInput newInput = new PBSTreeInput();
                    newInput.Name = tpInput.Name;
                    // The file stores one name per input, so it fills Name, DefinitionName and
                    // InternalName alike.
                    newInput.DefinitionName = tpInput.Name;
                    newInput.InternalName = tpInput.Name;
                    newInput.Id = new Guid(tpInput.Id);
                    newInput.Unit = tpInput.Unit;
                    newInput.Value = tpInput.Value;
                    newInput.Note = tpInput.Note;
                    newInput.IsCurrencyType = tpInput.IsCurrencyType;
                    newInput.IsHoursType = tpInput.IsHoursType;
                    // The life-cycle flag is looked up in lcList by the cost object's InternalName
                    // together with the input's name.
                    newInput.IsLifeCycle = lcList.IsInputLifeCycle(temp.InternalName, newInput.InternalName);
                    curPBSInputs.Add(newInput);
                }
            }
            temp.SetInputsList(curPBSInputs);

            // Add Metrics
            List<PBSTreeMetric> curPBSMetrics = new List<PBSTreeMetric>();
            if (tpCO.Metrics != null &&
                tpCO.Metrics.Metric != null &&
                tpCO.Metrics.Metric.Count() > 0)
            {
                foreach (TPPbsMetric tpMet in tpCO.Metrics.Metric)
                {
                    PBSTreeMetric newMetric = new PBSTreeMetric();
                    newMetric.Id = new Guid(tpMet.Id);
                    newMetric.Name = tpMet.Name;
                    newMetric.DefinitionName = tpMet.Name;
                    newMetric.InternalName = tpMet.Name;
                    newMetric.Unit = tpMet.Unit;
                    newMetric.Value = tpMet.Value;
                    newMetric.IsCurrencyType = tpMet.IsCurrencyType;
                    newMetric.IsHoursType = tpMet.IsHoursType;
                    // Metrics get their life-cycle flag the same way inputs do, through the metric
                    // lookup in lcList.
                    newMetric.IsLifeCycle = lcList.IsMetricLifeCycle(temp.InternalName, newMetric.InternalName);
                    curPBSMetrics.Add(newMetric);
                }
            }
            temp.SetMetrics(curPBSMetrics);

            // Add Activities
            List<Guid> actList = new List<Guid>();      // keeps the activity order
            // This dictionary is keyed and sorted by activity id, which loses the file order, so
            // actList records that order for SetActOrder. A repeated activity id makes
            // SortedDictionary.Add throw ArgumentException.
            SortedDictionary<Guid, PBSTreeAct> curPbsAct = new SortedDictionary<Guid, PBSTreeAct>();
            if (tpCO.Activities != null &&
                tpCO.Activities.Activity != null &&
                tpCO.Activities.Activity.Count() > 0)
            {
                foreach (TPPbsActivity tpAct in tpCO.Activities.Activity)
                {
                    PBSTreeAct newAct = GetNewPBSTreeAct(tpAct, temp.Id, wbsNode);
                    actList.Add(newAct.Id);
                    curPbsAct.Add(newAct.Id, newAct);
                }
            }
            temp.SetActList(curPbsAct);
            temp.SetActOrder(actList);


            return temp;
        }

        /// <summary>
        /// Builds one activity whose ParentId is the owning cost object's Id, with one resource per
        /// saved resource in file order. Each resource also receives the activity's assignment
        /// elements.
        /// </summary>
        private PBSTreeAct GetNewPBSTreeAct(TPPbsActivity xmlAct, Guid parentId, WbsTreeNode wbsNode)
        {
            PBSTreeAct newAct = new PBSTreeAct(myStringMapper, null);
            newAct.Id = new Guid(xmlAct.Id);
            newAct.Name = xmlAct.Name;
            newAct.Order = xmlAct.Order;
            newAct.ParentId = parentId;
            newAct.EstimatedCost = xmlAct.EstimatedCost;
            newAct.EstimatedCostLabor = xmlAct.EstimatedCostLabor;
            newAct.LaborRequirement = xmlAct.LaborRequirement;

            // Add Resources
            List<PBSTreeResource> curPbsRes = new List<PBSTreeResource>();
            if (xmlAct.Resources != null &&
                xmlAct.Resources.Resource != null &&
                xmlAct.Resources.Resource.Count() > 0)
            {
                List<TPPbsResource> xmlAResources = new List<TPPbsResource>(xmlAct.Resources.Resource);

                foreach (TPPbsResource xmlRes in xmlAResources)
                {
                    curPbsRes.Add(GetNewPBSTreeResource(xmlRes, xmlAct, wbsNode));
                }
            }
            newAct.myRes = curPbsRes;

            return newAct;
        }

        /// <summary>
        /// Converts a saved resource, taking its assignment elements from the parent activity
        /// because the file stores assignments per activity, not per resource. Every resource of an
        /// activity therefore gets the same set of assignments, each as its own element objects.
        /// </summary>
        private PBSTreeResource GetNewPBSTreeResource(TPPbsResource xmlRes, TPPbsActivity xmlAct, WbsTreeNode wbsNode)
        {
            PBSTreeResource curPBSRes = new PBSTreeResource(null);
            curPBSRes.Name = xmlRes.Name;
            curPBSRes.Id = new Guid(xmlRes.Id);
            SetPBSTreeResourceType(ref curPBSRes, xmlRes.ResourceType);
            // Converting from decimal to double can drop digits beyond about fifteen significant
            // figures.
            curPBSRes.EstimatedCost = Convert.ToDouble(xmlRes.EstimatedCost);

            // LaborRequirement is read only for labor resources, matching the way
            // AddActivitiesToTPWbsCostObject writes it.
            if (curPBSRes.Type == PBSTreeResource.PBSTreeResourceType.Labor)
                curPBSRes.LaborRequirement = Convert.ToDouble(xmlRes.LaborRequirement);

            // Add assignments from Activity
            SortedDictionary<Guid, PbsTreeWbsAssignmentElement> curPbsAsms = new SortedDictionary<Guid, PbsTreeWbsAssignmentElement>();

            if (xmlAct.AssignmentElementList != null &&
                xmlAct.AssignmentElementList.WbsAssignmentElement != null &&
                xmlAct.AssignmentElementList.WbsAssignmentElement.Count() > 0)
            {
                List<TPWbsAssignmentElement> xmlAsmts = new System.Collections.Generic.List<TPWbsAssignmentElement>(xmlAct.AssignmentElementList.WbsAssignmentElement);
                foreach (TPWbsAssignmentElement asmnt in xmlAsmts)
                {
                    PbsTreeWbsAssignmentElement pbsAsmnt = new PbsTreeWbsAssignmentElement();
                    pbsAsmnt.PercentLabor = asmnt.PercentLabor;
                    pbsAsmnt.PercentNonLabor = asmnt.PercentNonLabor;
                    SetPbsTreeWbsAssignmentElementType(ref pbsAsmnt, asmnt.Type);
                    pbsAsmnt.WbsElementId = new Guid(asmnt.WbsElementId);
                    // The name is resolved while the resource is built, so wbsNode must already
                    // hold every WBS element that an assignment refers to.
                    pbsAsmnt.WbsElementName = wbsNode.GetWbsFullNameById(pbsAsmnt.WbsElementId);

                    if (pbsAsmnt.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance &&
                        asmnt.Hours > 0)
                        pbsAsmnt.SpecifyHours(asmnt.Hours);

                    curPBSRes.AssignmentElements.Add(pbsAsmnt.WbsElementId, pbsAsmnt);
                }
            }

            return curPBSRes;
        }

        /// <summary>
        /// Unknown resource types map to Undefined instead of failing, so such a resource still
        /// loads but is not treated as labor.
        /// </summary>
        private void SetPBSTreeResourceType(ref PBSTreeResource r, TPPbsResourceType rt)
        {
            switch (rt)
            {
                case TPPbsResourceType.Labor:
                    r.Type = PBSTreeResource.PBSTreeResourceType.Labor;
                    break;
                case TPPbsResourceType.Material:
                    r.Type = PBSTreeResource.PBSTreeResourceType.Material;
                    break;
                case TPPbsResourceType.OtherCost:
                    r.Type = PBSTreeResource.PBSTreeResourceType.OtherCost;
                    break;
                default:
                    r.Type = PBSTreeResource.PBSTreeResourceType.Undefined;
                    break;
            }
        }

        private void SetTPWbsAssignmentElementType(ref TPWbsAssignmentElement ele, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type)
        {
            switch (type)
            {
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject:
                    ele.Type = TPWbsAssignmentType.All;
                    break;
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global:
                    ele.Type = TPWbsAssignmentType.Single;
                    break;
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance:
                    ele.Type = TPWbsAssignmentType.SingleActivityInstance;
                    break;
                default:
                    throw new Exception("Wbs Assignment Type not set");
            }
        }

        /// <summary>
        /// Write-side inverse of SetPBSTreeResourceType: Undefined and any unlisted value are
        /// written as Undefined.
        /// </summary>
        private void SetTPPbsResourceType(ref TPPbsResource r, PBSTreeResource.PBSTreeResourceType type)
        {
            switch (type)
            {
                case PBSTreeResource.PBSTreeResourceType.Labor:
                    r.ResourceType = TPPbsResourceType.Labor;
                    break;
                case PBSTreeResource.PBSTreeResourceType.Material:
                    r.ResourceType = TPPbsResourceType.Material;
                    break;
                case PBSTreeResource.PBSTreeResourceType.OtherCost:
                    r.ResourceType = TPPbsResourceType.OtherCost;
                    break;
                default:
                    r.ResourceType = TPPbsResourceType.Undefined;
                    break;
            }
        }

        #endregion

        #region BelroTix Export / TP Map Launching

        public void CreateAndSavetpMapFileforBelroTix(string fullPath)
        {
        }

        public void CreateLaunchingTPMapFile(LaunchInfo.LaunchMode lauchMode, string tempTPMapFile, string targetPath) { throw new Exception("Use newer version of XMLHandler"); }
        #endregion

        #region methods needed for opening the file

        public string GetEmptyPbsWbsXml(string projName)
        {
            return String.Empty;
        }
        #endregion

        public void AddAssignmentsToExistingWbsPBSFromFile(ref PBSTreeNode pbsNode, WbsTreeNode wbsNode, string fileName, string appPath, SortedDictionary<Guid, Guid> wbsIdMap)
        {
            throw new NotSupportedException();
        }

        public void CreateTPMapforBelroTixExport(string projName,
                                                  Guid projId,
                                                  string currencySymbol,
                                                  WbsTreeNode wbsNode,
                                                  PBSTreeNode pbsNode,
                                                  List<List<string>> resultData,
                                                  LaunchInfo li,
                                                  string fileName)
        {
            throw new NotSupportedException("CreateTPMapforBelroTixExport not supported");
        }

        public void GetProjectNameandId(out string projName, out Guid projId, string xml)
        {
            projName = String.Empty;
            projId = Guid.Empty;
        }
    }
}
