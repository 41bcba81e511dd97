/*
 * Converts between TPWbs XML, validated against the TPWbsV1_4.xsd schema, and the domain WBS and
 * PBS trees. Reading starts with DeserializeAndValidateWbsXml. The first WbsElement and the first
 * CostObject are then taken as roots and expanded by BuildWbsTree and BuildPbsTree. When only
 * assignments are wanted, AssignAssignmentsFromXml instead walks the XML cost objects against an
 * existing PBS tree and replaces each matched resource's assignments. Writing runs the reverse
 * recursion through BuildWbsXmlTree and BuildPbsFullXmlTree and serializes a TPWbs with
 * XmlSerializer; other methods write small launch files or pull out only the project name and id.
 * The WBS tree is built before any PBS data, because every assignment read looks up its WBS
 * element's full name and order in that tree.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.IO;

using EMViewerLib.Domain;

using System.Xml.Schema;
using System.Xml.Serialization;

using LaunchPadUtility;
using LaunchPadUtility.XMLSchemaV1_4;

namespace EMViewerLib.BL
{
    /// <summary>
    /// IXmlHandler implementation for the version 1.4 layout of TPWbs; apart from the string mapper
    /// it keeps no state between calls, so each call builds its trees or files from scratch.
    /// </summary>
    class XmlHandlerV1_4 : IXmlHandler
    {
        /// <summary>
        /// The only instance state; set once by the constructor and handed, unchanged, to every
        /// PBSTreeAct created in GetNewPBSTreeAct.
        /// </summary>
        private IStringMapper myStringMapper;

        public XmlHandlerV1_4(IStringMapper sm)
        {
            myStringMapper = sm;
        }

        #region Convert_xml_to_Object
        /// <summary>
        /// Builds a new WBS tree from the passed in xml representation
        /// </summary>
        /// <param name="pbsNode">Null if no assignments, PbsTreeNode otherwise</param>
        /// <param name="xml">Xml string representation of a WBS</param>
        /// <param name="appPath">Path to the Wbs (working/installed)</param>
        /// <param name="currencySymbol">Out variable, passes currency symbol of imported tpWbs</param>
        /// <returns></returns>
        public EMViewerLib.Domain.WbsTreeNode FillWbsNodeFromXml(PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol)
        {
            // Passes addAssignments as true, so after the WBS tree is built, the resource
            // assignments found in the XML are copied onto the matching resources of pbsNode.
            return InternalFillWbsNodeFromXml(pbsNode, xml, appPath, out currencySymbol, true);
        }

        /// <summary>
        /// Builds a WBS tree from the passed in xml, without assignments
        /// </summary>
        /// <param name="pbsNode"></param>
        /// <param name="xml"></param>
        /// <param name="appPath"></param>
        /// <param name="currencySymbol"></param>
        /// <returns></returns>
        public EMViewerLib.Domain.WbsTreeNode FillWbsNodeFromXmlNoAssignment(PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol)
        {
            // Same parse and WBS build as FillWbsNodeFromXml; with addAssignments false the
            // assignment walk is skipped, so pbsNode is never read or changed.
            return InternalFillWbsNodeFromXml(pbsNode, xml, appPath, out currencySymbol, false);
        }

        #region Support for FillWbsNodeFrom xml
        /// <summary>
        /// Shared body of both Fill methods: validate and deserialize, rebuild the WBS tree from
        /// its first root element, then optionally merge assignments into pbsNode. Returns null
        /// when the XML has no WbsElement. The assignment step needs that tree, because each
        /// assignment resolves its WBS name and order through it.
        /// </summary>
        private EMViewerLib.Domain.WbsTreeNode InternalFillWbsNodeFromXml(PBSTreeNode pbsNode, string xml, string appPath,
            out string currencySymbol, bool addAssignments)
        {
            string validateMessage = string.Empty;

            TPWbs curWbs = new TPWbs();
            // The string is handed to XmlReader.Create, which treats it as a URI or path rather
            // than XML text. Schema errors are rethrown inside the helper, so a false return here
            // comes only from validation warnings, and its message becomes the text of this
            // exception.
            if (!DeserializeAndValidateWbsXml(ref curWbs, xml, out validateMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateMessage));

            // Build wbs tree
            EMViewerLib.Domain.WbsTreeNode returnTreeNode = null;
            // Only the first element of WbsMasterList is read as the root, and it always becomes a
            // WbsTreeNode even if it has no children. Its fields are copied the same way
            // GetNewWbsTreeNode copies them, so the root's WbsId keeps its raw value.
            if (curWbs.WbsMasterList != null && curWbs.WbsMasterList.WbsElement != null && curWbs.WbsMasterList.WbsElement.Count() > 0)
            {
                EMViewerLib.Domain.WbsTreeElement startEle = new EMViewerLib.Domain.WbsTreeElement();
                TPWbsElement startTPEle = curWbs.WbsMasterList.WbsElement.First();
                startEle.Indent = startTPEle.Indent;
                startEle.Name = startTPEle.Name;
                startEle.WbsId = startTPEle.Id;
                startEle.Order = startTPEle.Order;
                // new Guid throws FormatException if UniqueId is not a GUID string, so a malformed
                // root id aborts the whole load.
                startEle.UniqueId = new Guid(startTPEle.UniqueId);
                startEle.BottomsUpCost = startTPEle.ProvidedCost;
                startEle.Attributes = startTPEle.AttributeContainer; 
                returnTreeNode = new EMViewerLib.Domain.WbsTreeNode(startEle);
                // Fills the root's children recursively; BuildWbsTree clears the child list first.
                BuildWbsTree(returnTreeNode, startTPEle);
            }

            // Try to build the pbs-wbs assignments
            if (curWbs.PBSCostObjects != null )
            {
                // Needs both a PBS section and a built WBS tree; without a WBS root no assignment
                // could resolve its element name, so the step is skipped.
                if (addAssignments && curWbs.PBSCostObjects.CostObject != null && returnTreeNode != null)
                {
                    // This is the PBS starting point
                    TPPbsCostObject tpCO = curWbs.PBSCostObjects.CostObject.First();
                    // The first XML cost object is matched against pbsNode by InternalName and
                    // Order, and the walk then descends through matching children.
                    AssignAssignmentsFromXml(tpCO, returnTreeNode, pbsNode);
                }
            }

            // Copied whether or not any tree was built, so callers get the symbol even for an XML
            // that has no elements.
            currencySymbol = curWbs.CurrencySymbol;

            return returnTreeNode;
        }

        /// <summary>
        /// Used by New Lib Batch, allows import assignment tpmap.
        /// </summary>
        /// <param name="pbsNode"></param>
        /// <param name="wbsNode"></param>
        /// <param name="fileName"></param>
        /// <param name="appPath"></param>
        /// <param name="wbsIdMap"></param>
        public void AddAssignmentsToExistingWbsPBSFromFile(ref PBSTreeNode pbsNode, EMViewerLib.Domain.WbsTreeNode wbsNode, string fileName, string appPath, SortedDictionary<Guid, Guid> wbsIdMap)
        {
            // Batch entry point: no trees are built from the file. Its assignments are applied to
            // an existing PBS and WBS pair, and wbsIdMap translates old WBS element ids to ids in
            // wbsNode.
            string validateMessage = string.Empty;

            TPWbs curWbs = new TPWbs();
            // fileName goes to XmlReader.Create as a path or URI; as in the Fill methods, a false
            // result means only warnings were reported.
            if (!DeserializeAndValidateWbsXml(ref curWbs, fileName, out validateMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateMessage));


            // Try to build the pbs-wbs assignments
            if (curWbs.PBSCostObjects != null)
            {
                // Nothing happens unless the file has cost objects and both target trees are
                // present.
                if(curWbs.PBSCostObjects.CostObject != null && wbsNode != null && pbsNode != null)
                {
                    // This is the PBS starting point
                    TPPbsCostObject tpCO = curWbs.PBSCostObjects.CostObject.First();
                    // Each XML WBS id found as a key in wbsIdMap is swapped for its mapped value
                    // before the assignment is stored, so assignments land on the renumbered WBS
                    // elements.
                    AssignAssignmentsFromXml(tpCO, wbsNode, pbsNode, wbsIdMap);
                }
            }
        }

        /// <summary>
        /// Builds both the WBS tree and the PBS tree from the passed in xml
        /// </summary>
        /// <param name="outWbsTreeNode"></param>
        /// <param name="outPbsTreeNode"></param>
        /// <param name="currencySymbol"></param>
        /// <param name="xml"></param>
        /// <param name="appPath"></param>
        /// <param name="lcList"></param>
        public void FillWbsAndPbsNodeFromXml(out EMViewerLib.Domain.WbsTreeNode outWbsTreeNode, out PBSTreeNode outPbsTreeNode,
            out string currencySymbol, string xml, string appPath, LifeCylcleList lcList)
        {
            string validateMessage = string.Empty;

            TPWbs curWbs = new TPWbs();
            // Same validation contract as the other readers: errors throw from the helper, and
            // warnings surface here as "Invalid XML".
            if (!DeserializeAndValidateWbsXml(ref curWbs, xml, out validateMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateMessage));

            // Build wbs tree
            EMViewerLib.Domain.WbsTreeNode wbsTreeNode = null;
            // WBS is built before PBS because GetNewPBSTreeCO passes wbsTreeNode down to each
            // resource, which looks up assignment names and orders in it.
            if (curWbs.WbsMasterList != null && curWbs.WbsMasterList.WbsElement != null && curWbs.WbsMasterList.WbsElement.Count() > 0)
            {
                EMViewerLib.Domain.WbsTreeElement startEle = new EMViewerLib.Domain.WbsTreeElement();
                TPWbsElement startTPEle = curWbs.WbsMasterList.WbsElement.First();
                startEle.Indent = startTPEle.Indent;
                startEle.Name = startTPEle.Name;
                startEle.WbsId = startTPEle.Id;
                startEle.Order = startTPEle.Order;
                startEle.UniqueId = new Guid(startTPEle.UniqueId);
                startEle.BottomsUpCost = startTPEle.ProvidedCost;
                startEle.Attributes = startTPEle.AttributeContainer;
                wbsTreeNode = new EMViewerLib.Domain.WbsTreeNode(startEle);
                BuildWbsTree(wbsTreeNode, startTPEle);
            }

            // Build pbs tree
            PBSTreeNode pbsTreeNode = null;
            // The PBS root exists only when there is at least one cost object; otherwise
            // outPbsTreeNode is returned as null.
            if (curWbs.PBSCostObjects != null && curWbs.PBSCostObjects.CostObject != null && curWbs.PBSCostObjects.CostObject.Count() > 0)
            {
                TPPbsCostObject rootCO = curWbs.PBSCostObjects.CostObject.First();
                // The root is always created as a PBSTreeNode with a null parent, even when it has
                // no child cost objects.
                pbsTreeNode = new PBSTreeNode(GetNewPBSTreeCO(rootCO, wbsTreeNode, lcList), null);
                // lcList is used by GetNewPBSTreeCO to mark inputs and metrics as life-cycle
                // values, so it must not be null while any cost object has inputs or metrics.
                BuildPbsTree(pbsTreeNode, wbsTreeNode, rootCO, lcList);
            }

            // The out parameters are set only here at the end, so any exception earlier leaves the
            // caller with no partial trees.
            outWbsTreeNode = wbsTreeNode;
            outPbsTreeNode = pbsTreeNode;
            currencySymbol = curWbs.CurrencySymbol;
        }

        /// <summary>
        /// Builds the trees from the passed in xml and returns the generic assignments of the PBS
        /// </summary>
        /// <param name="xml"></param>
        /// <param name="appPath"></param>
        /// <param name="lcList"></param>
        /// <returns></returns>
        public SortedDictionary<string, PbsTreeWbsAssignmentElement> GetGenericAssignments(string xml, string appPath, LifeCylcleList lcList)
        {
            string validateMessage = string.Empty;

            TPWbs curWbs = new TPWbs();
            // The full trees are built only to collect assignments; the WBS tree serves as the
            // name and order lookup for each resource's assignments.
            if (!DeserializeAndValidateWbsXml(ref curWbs, xml, out validateMessage, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateMessage));

            // Build wbs tree
            EMViewerLib.Domain.WbsTreeNode wbsTreeNode = null;
            if (curWbs.WbsMasterList != null && curWbs.WbsMasterList.WbsElement != null && curWbs.WbsMasterList.WbsElement.Count() > 0)
            {
                EMViewerLib.Domain.WbsTreeElement startEle = new EMViewerLib.Domain.WbsTreeElement();
                TPWbsElement startTPEle = curWbs.WbsMasterList.WbsElement.First();
                startEle.Indent = startTPEle.Indent;
                startEle.Name = startTPEle.Name;
                startEle.WbsId = startTPEle.Id;
                startEle.Order = startTPEle.Order;
                startEle.UniqueId = new Guid(startTPEle.UniqueId);
                startEle.BottomsUpCost = startTPEle.ProvidedCost;
                startEle.Attributes = startTPEle.AttributeContainer;
                wbsTreeNode = new EMViewerLib.Domain.WbsTreeNode(startEle);
                BuildWbsTree(wbsTreeNode, startTPEle);
            }

            // Build pbs tree
            if (curWbs.PBSCostObjects == null || curWbs.PBSCostObjects.CostObject == null ||
                curWbs.PBSCostObjects.CostObject.Count() < 1)
                throw new Exception("Xml does not contain any PBS elements.");

            // Unlike FillWbsAndPbsNodeFromXml, a missing PBS section is an error here, raised by
            // the check just above.
            TPPbsCostObject rootCO = curWbs.PBSCostObjects.CostObject.First();
            PBSTreeNode pbsTreeNode = new PBSTreeNode(GetNewPBSTreeCO(rootCO, wbsTreeNode, lcList), null);
            BuildPbsTree(pbsTreeNode, wbsTreeNode, rootCO, lcList);

            // Collected by the PBS tree's own GetGenericAssignments, which fills this dictionary
            // in place through the ref argument.
            SortedDictionary<string, PbsTreeWbsAssignmentElement> assignments = new SortedDictionary<string, PbsTreeWbsAssignmentElement>();
            pbsTreeNode.GetGenericAssignments(ref assignments);
            return assignments;
        }

        /// <summary>
        /// Builds a wbs tree from the xml elements
        /// </summary>
        /// <param name="wbsNode"></param>
        /// <param name="tpWbsElement"></param>
        private void BuildWbsTree(EMViewerLib.Domain.WbsTreeNode wbsNode, TPWbsElement tpWbsElement)
        {
            // Clearing first lets the method be called on a node that already has children without
            // duplicating them.
            wbsNode.GetChildren().Clear();

            // A null WbsElement array is treated as empty. The WbsElements container itself is
            // dereferenced, so every element in the XML must carry one; BuildWbsXmlTree always
            // writes it.
            List<TPWbsElement> tpWbsElements
                = new List<TPWbsElement>(tpWbsElement.WbsElements.WbsElement ?? new TPWbsElement[0]);
            List<EMViewerLib.Domain.WbsTreeBase> children = new List<EMViewerLib.Domain.WbsTreeBase>();
            foreach (TPWbsElement ele in tpWbsElements)
            {
                // An element with at least one child becomes a WbsTreeNode and is expanded
                // recursively before it is attached; one with none becomes a WbsTreeLeaf. For
                // example, an element with children A and B (both childless) gives a node holding
                // two leaves.
                if (ele.WbsElements.WbsElement != null &&
                    ele.WbsElements.WbsElement.Count() > 0)
                {
                    // The subtree is fully built before it is added to its parent, so the parent
                    // never holds a half-built child.
                    EMViewerLib.Domain.WbsTreeNode newTreeNode = GetNewWbsTreeNode(ele);
                    BuildWbsTree(newTreeNode, ele);
                    wbsNode.GetChildren().Add(newTreeNode);
                }
                else 
                {
                    EMViewerLib.Domain.WbsTreeLeaf newLeaf = GetNewWbsTreeLeaf(ele);
                    wbsNode.GetChildren().Add(newLeaf);
                }
            }
        }

        /// <summary>
        /// Copies the XML element's fields into a new WbsTreeNode without children; WbsId is kept
        /// exactly as it appears in the XML.
        /// </summary>
        private EMViewerLib.Domain.WbsTreeNode GetNewWbsTreeNode(TPWbsElement tpEle)
        {
            EMViewerLib.Domain.WbsTreeElement newEle = new EMViewerLib.Domain.WbsTreeElement();
            newEle.Indent = tpEle.Indent;
            newEle.Name = tpEle.Name;
            newEle.WbsId = tpEle.Id;
            newEle.Order = tpEle.Order;
            newEle.UniqueId = new Guid(tpEle.UniqueId);
            newEle.BottomsUpCost = tpEle.ProvidedCost;
            newEle.Attributes = tpEle.AttributeContainer;

            EMViewerLib.Domain.WbsTreeNode retVal = new EMViewerLib.Domain.WbsTreeNode(newEle);

            return retVal;
        }
        /// <summary>
        /// Builds a leaf the same way as GetNewWbsTreeNode, except for the WbsId, which is
        /// normalized.
        /// </summary>
        private EMViewerLib.Domain.WbsTreeLeaf GetNewWbsTreeLeaf(TPWbsElement tpEle)
        {
            EMViewerLib.Domain.WbsTreeElement newEle = new EMViewerLib.Domain.WbsTreeElement();
            newEle.Indent = tpEle.Indent;
            newEle.Name = tpEle.Name;
            // Only leaves have their id trimmed and passed through Utility.RemoveEndingZeros; node
            // ids are kept as read, so the two kinds can differ in form.
            newEle.WbsId = EMViewerLib.Domain.Utility.RemoveEndingZeros(tpEle.Id.Trim());
            newEle.Order = tpEle.Order;
            newEle.UniqueId = new Guid(tpEle.UniqueId);
            newEle.BottomsUpCost = tpEle.ProvidedCost;
            newEle.Attributes = tpEle.AttributeContainer;

            EMViewerLib.Domain.WbsTreeLeaf retVal = new EMViewerLib.Domain.WbsTreeLeaf(newEle);

            return retVal;
        }

        /// <summary>
        /// Mirrors BuildWbsTree for cost objects: a child with no child cost objects becomes a
        /// PBSTreeLeaf, any other child becomes a PBSTreeNode and is recursed into. Every new
        /// element is created with a null parent argument.
        /// </summary>
        private void BuildPbsTree(EMViewerLib.Domain.PBSTreeNode pbsNode, EMViewerLib.Domain.WbsTreeNode wbsNode, TPPbsCostObject xmlCO, LifeCylcleList lcList)
        {
            // Cleared first, so rebuilding a node replaces its children instead of appending to
            // them.
            pbsNode.GetChildren().Clear();

            // Unlike the WBS side, a missing CostObjects container is tolerated here and simply
            // yields no children.
            if (xmlCO.CostObjects == null ||
                xmlCO.CostObjects.CostObject == null ||
                xmlCO.CostObjects.CostObject.Count() == 0)
                return;

            List<TPPbsCostObject> tpChildCOs
                = new List<TPPbsCostObject>(xmlCO.CostObjects.CostObject);
            foreach (TPPbsCostObject tpCO in tpChildCOs)
            {
                // Leaf test: the CostObjects container is absent, its array is null, or the array
                // is empty.
                if (tpCO.CostObjects == null ||
                tpCO.CostObjects.CostObject == null ||
                tpCO.CostObjects.CostObject.Count() == 0)
                {
                    // wbsNode is passed down so each resource's assignments can resolve their WBS
                    // element names and orders.
                    EMViewerLib.Domain.PBSTreeCO tmpCO = GetNewPBSTreeCO(tpCO, wbsNode, lcList);
                    EMViewerLib.Domain.PBSTreeLeaf newLeaf = new EMViewerLib.Domain.PBSTreeLeaf(tmpCO, null);
                    pbsNode.GetChildren().Add(newLeaf);
                }
                else
                {
                    // The subtree is finished before it is attached, keeping the XML child order.
                    EMViewerLib.Domain.PBSTreeCO tmpCO = GetNewPBSTreeCO(tpCO, wbsNode, lcList);
                    EMViewerLib.Domain.PBSTreeNode newNode = new EMViewerLib.Domain.PBSTreeNode(tmpCO, null);
                    BuildPbsTree(newNode, wbsNode, tpCO, lcList);
                    pbsNode.GetChildren().Add(newNode);
                }
            }
        }

        #endregion

        /// <summary>
        /// Attempts to deserialize the xml contained in fileName
        /// </summary>
        /// <param name="curWbs"></param>
        /// <param name="fileName"></param>
        /// <param name="validateMessage"></param>
        /// <param name="appPath"></param>
        /// <returns></returns>
        static public bool DeserializeAndValidateWbsXml(ref TPWbs curWbs, string fileName, out string validateMessage, string appPath)
        {
            // Holds the message of the most recent validation event; each event overwrites it, so
            // only the last one is returned.
            string errMessage = string.Empty;
            bool success = true;

            // The schema is loaded from disk on every call; nothing is cached between reads.
            XmlSchemaSet schemaSet = new XmlSchemaSet();
            // Plain concatenation, so appPath must already end with a directory separator for the
            // schema file to be found.
            string schemaFileName = appPath + "TPWbsV1_4.xsd";
            // A null target namespace makes XmlSchemaSet take the namespace declared inside the
            // schema file.
            schemaSet.Add(null, schemaFileName);

            Exception firstException = null;
            // Identity constraints make the schema's key and unique rules part of validation, and
            // warnings are raised as events instead of being ignored.
            XmlReaderSettings settings = new XmlReaderSettings
            {
                Schemas = schemaSet,
                ValidationType = System.Xml.ValidationType.Schema,
                ValidationFlags = XmlSchemaValidationFlags.ReportValidationWarnings | XmlSchemaValidationFlags.ProcessIdentityConstraints,
            };
            // With a handler attached, validation problems do not throw while reading; they come
            // through here, and deserialization carries on to the end of the document.
            settings.ValidationEventHandler += (sender, args) =>
            {
                // Warnings only mark the result as failed and keep their message text, and no
                // exception is recorded for them.
                if (args.Severity == XmlSeverityType.Warning)
                {
                    success = false;
                    errMessage = args.Message;
                }
                else
                {
                    // Only the first error's exception is kept; it is rethrown after reading, so
                    // errors are never reported through the false return.
                    if (firstException == null)
                    {
                        firstException = args.Exception;
                    }
                    success = false;
                    // For errors the full exception text, including stack detail, replaces any
                    // earlier message.
                    errMessage = args.Exception.ToString();
                }
            };

            // Validation happens as the serializer pulls nodes from this reader, so it covers
            // exactly the nodes that get read.
            using (XmlReader reader = XmlReader.Create(fileName, settings))
            {
                var serializer = new XmlSerializer(typeof(TPWbs));
                // The ref argument is replaced outright; whatever the caller passed in is
                // discarded.
                curWbs = (TPWbs)serializer.Deserialize(reader);
            }

            // Rethrown only after the reader is disposed, so the file is released before the
            // caller sees the error.
            if (firstException != null)
            {
                throw firstException;
            }

            // Reached only when no schema error occurred, so a false result here always stems from
            // warnings.
            validateMessage = errMessage;
            return success;
        }

        #endregion

        #region Convert_object_to_xml

        /// <summary>
        /// Writes the whole project to fileName: header fields, the WBS root with per-element
        /// results, and the full PBS tree. Any existing file is overwritten.
        /// </summary>
        public void SaveFullXmlToFile(string projName, Guid projId, string currencySymbol,
            WbsTreeNode wbsNode, PBSTreeNode pbsNode,
            List<List<string>> resultData, LaunchInfo li, string fileName)
        {
            TPWbs newClass = new TPWbs();
            newClass.Name = projName;
            newClass.Id = projId.ToString();
            newClass.CurrencySymbol = currencySymbol;
            // Without LaunchInfo the launch fields get empty values and the Undefined launch type,
            // so the file still carries every header field. Command is empty in both branches.
            if (li != null)
            {
                newClass.TargetPath = li.TargetFile;
                newClass.Command = string.Empty;
                newClass.LaunchType = GetTPWbsLaunchTypeFromLaunchInfo(li.curLaunchMode);
            }
            else
            {
                newClass.TargetPath = string.Empty;
                newClass.Command = string.Empty;
                newClass.LaunchType = TPWbsLaunchType.Undefined;
            }

            //////////////////////
            // WBS Master List //
            ////////////////////
            newClass.WbsMasterList = new TPWbsMasterList();
            // When a WBS tree is present it becomes the single root of WbsMasterList. With no tree
            // an empty array is written, and the readers then return a null WBS tree for that
            // file.
            if (wbsNode != null)
            {
                // A "blank" wbs node should still have a root element, so we will create that here
                TPWbsElement rootEle = BuildWbsXmlTree(wbsNode, resultData);
                newClass.WbsMasterList = new TPWbsMasterList();
                newClass.WbsMasterList.WbsElement = new TPWbsElement[] { rootEle };
            }
            else
            {
                newClass.WbsMasterList.WbsElement = new TPWbsElement[0];
            }

            /////////////////////
            // PBS Master List //
            ///////////////////
            newClass.PBSCostObjects = new TPPbsCostObjects();
            // Same single-root rule for the PBS side; an empty array here makes the readers return
            // a null PBS tree.
            if (pbsNode != null)
            {
                TPPbsCostObject rootCO = BuildPbsFullXmlTree(pbsNode);
                newClass.PBSCostObjects = new TPPbsCostObjects();
                newClass.PBSCostObjects.CostObject = new TPPbsCostObject[] { rootCO };
            }
            else
            {
                newClass.PBSCostObjects.CostObject = new TPPbsCostObject[0];
            }

            // Serialize class to Xml and save to file
            XmlSerializer ser = new XmlSerializer(newClass.GetType());
            // Encoding.UTF8 writes a byte order mark at the start of the file, and false means any
            // existing file is truncated.
            StreamWriter dataOut = new StreamWriter(fileName, false, Encoding.UTF8);

            ser.Serialize(dataOut, newClass);
            dataOut.Flush();
            dataOut.Close();
        }

        /// <summary>
        /// Returns the result string containing data for the specified element id.
        /// </summary>
        /// <param name="resultData"></param>
        /// <param name="Id"></param>
        /// <returns></returns>
        private TPWbsElementResult GetWbsResultFromData(List<List<string>> resultData, Guid Id)
        {
            // Looks up the one row for an element in resultData, whose rows are laid out as id,
            // total cost, start date, then labor cost, labor requirement and non-labor cost, each
            // preceded by its fiscal year, nine columns in all.
            TPWbsElementResult result = new TPWbsElementResult();
            // Ids are compared as strings using Guid.ToString's default lowercase hyphenated form,
            // so column 0 must use that exact form to match.
            IEnumerable<List<string>> sortedItems = resultData.Where(x => x[0] == Id.ToString());
            // Exactly one matching row is required; none or several both fall back to zeros and
            // empty strings instead of choosing a row.
            if(sortedItems.Count() ==1)
            {
                result.TotalCost = Convert.ToDouble(sortedItems.First()[1]);
                result.StartDate = sortedItems.First()[2];
                result.LaborCostFiscalYear = sortedItems.First()[3];
                result.LaborCost = Convert.ToDouble(sortedItems.First()[4]);
                result.LaborRequirementFiscalYear = sortedItems.First()[5];
                result.LaborRequirement = Convert.ToDouble(sortedItems.First()[6]);
                result.NonLaborCostFiscalYear = sortedItems.First()[7];
                result.NonLaborCost = Convert.ToDouble(sortedItems.First()[8]);
            }
            else
            {
                //initialize to empty objects
                result.TotalCost = 0;
                // Empty strings rather than nulls, so every result property has a value when it is
                // serialized.
                result.StartDate = string.Empty;
                result.LaborCostFiscalYear = string.Empty;
                result.LaborCost = 0;
                result.LaborRequirementFiscalYear = string.Empty;
                result.LaborRequirement = 0;
                result.NonLaborCostFiscalYear = string.Empty;
                result.NonLaborCost = 0;
            }

            return result;
        }
        
        /// <summary>
        /// Converts a domain WBS element and, recursively, its children into XML elements. Each
        /// element gets exactly one WbsResult, taken from resultData by the element's UniqueId.
        /// </summary>
        private TPWbsElement BuildWbsXmlTree(EMViewerLib.Domain.WbsTreeBase wbsNode, List<List<string>> resultData)
        {
            TPWbsElement retVal = new TPWbsElement();
            retVal.Id = wbsNode.Id;
            retVal.Indent = wbsNode.Indent;
            retVal.Name = wbsNode.Name;
            retVal.Order = wbsNode.Order;
            retVal.UniqueId = wbsNode.UniqueId.ToString();
            retVal.ProvidedCost = wbsNode.BottomsUpCost;
            retVal.AttributeContainer = wbsNode.Attributes;
            
            // Build Result
            TPWbsElementResult result = new TPWbsElementResult();
            retVal.WbsResults = new TPWbsElementResults();
            // Needed so the start date can be recovered
            TPWbsElementResult resultTest = GetWbsResultFromData(resultData, wbsNode.UniqueId);
            // The result list always has one entry, with zeros when resultData has no single
            // matching row.
            retVal.WbsResults.WbsResult = new List<TPWbsElementResult>() { resultTest }.ToArray();

            // Add any WbsElements that exits (skip root element)
            List<TPWbsElement> tpWbsElements = new List<TPWbsElement>();

            // Children are written in the order GetChildren returns them; null entries are skipped
            // and not written as empty elements.
            foreach (EMViewerLib.Domain.WbsTreeBase child in wbsNode.GetChildren())
            {
                if( child != null)
                    tpWbsElements.Add(BuildWbsXmlTree(child, resultData));
            }

            // WbsElements is always set, with an empty array for leaves, because BuildWbsTree
            // dereferences that container on every element when the file is read back.
            if (tpWbsElements.Count() > 0)
            {
                retVal.WbsElements = new TPWbsElements();
                retVal.WbsElements.WbsElement = tpWbsElements.ToArray();
            }
            else
            {
                retVal.WbsElements = new TPWbsElements();
                retVal.WbsElements.WbsElement = new TPWbsElement[0];
            }

            return retVal;
        }
        
        /// <summary>
        /// Writes a cost object and, recursively, its children, including activities, resources,
        /// inputs, metrics and assignments, so a reader can rebuild the PBS tree and its
        /// assignments from this output.
        /// </summary>
        private TPPbsCostObject BuildPbsFullXmlTree(EMViewerLib.Domain.PBSTreeBase pbsNode)
        {
            TPPbsCostObject retVal = new TPPbsCostObject();
            // All of the cost object's data comes from its PBSTreeCO; the tree node itself
            // supplies only the children.
            EMViewerLib.Domain.PBSTreeCO myCO = pbsNode.GetCO();
            // Setup top-level CO properties
            retVal.DefinitionName = myCO.DefinitionName;
            retVal.InternalName = myCO.InternalName;
            retVal.Indent = myCO.Indent;
            retVal.Name = myCO.Name;
            retVal.Order = myCO.Order;
            retVal.TPId = myCO.Id.ToString();
            retVal.UniqueId = myCO.UniqueId.ToString();
            // A null note is written as an empty string; the same is done for input and metric
            // values below.
            if (myCO.Note == null) retVal.Note = string.Empty;
            else retVal.Note = myCO.Note;

            retVal.EstimatedCost = myCO.EstimatedCost;
            retVal.LaborRequirement = myCO.LaborRequirement;

            // Activities
            AddActivitiesToTPWbsCostObject(ref retVal, myCO);

            // Inputs
            List<TPPbsInput> inputTPs = new List<TPPbsInput>();
            List<EMViewerLib.Domain.PBSTreeInput> myInputs = myCO.GetInputs();  // don't need to filter by those assigned, already done in CO
            foreach (EMViewerLib.Domain.PBSTreeInput input in myInputs)
            {
                TPPbsInput newIn = new TPPbsInput();
                newIn.Id = input.Id.ToString();
                newIn.Name = input.Name;
                newIn.InternalName = input.InternalName;
                // Input notes are copied as they are, with no null replacement, unlike values.
                if (input.Value == null) newIn.Value = string.Empty;
                else newIn.Value = input.Value;
                newIn.Unit = input.Unit;
                newIn.Note = input.Note;
                newIn.IsCurrencyType = input.IsCurrencyType;
                newIn.IsHoursType = input.IsHoursType;
                
                inputTPs.Add(newIn);
            }
            retVal.Inputs = new TPPbsInputs();
            retVal.Inputs.Input = inputTPs.ToArray();

            // Metrics
            List<TPPbsMetric> metricTPs = new List<TPPbsMetric>();
            // Every metric of the cost object is written, in the order GetMetrics returns them.
            List<EMViewerLib.Domain.PBSTreeMetric> myMetrics = myCO.GetMetrics(); // not just those assigned
            foreach (EMViewerLib.Domain.PBSTreeMetric met in myMetrics)
            {
                TPPbsMetric newMet = new TPPbsMetric();
                newMet.Id = met.Id.ToString();
                newMet.Name = met.Name;
                newMet.InternalName = met.InternalName;
                newMet.Unit = met.Unit;
                if (met.Value == null) newMet.Value = string.Empty;
                else newMet.Value = met.Value;
                newMet.IsCurrencyType = met.IsCurrencyType;
                newMet.IsHoursType = met.IsHoursType;
                
                metricTPs.Add(newMet);
            }
            retVal.Metrics = new TPPbsMetrics();
            retVal.Metrics.Metric = metricTPs.ToArray();

            // PBSCostObjects
            List<TPPbsCostObject> coTPs = new List<TPPbsCostObject>();
            // Recursion depth follows the PBS tree depth; leaves get an empty CostObject array,
            // never a null container.
            foreach (EMViewerLib.Domain.PBSTreeBase co in pbsNode.GetChildren())
                coTPs.Add(BuildPbsFullXmlTree(co));

            // CostObjects is always present because AssignAssignmentsFromXml reads
            // inCO.CostObjects.CostObject without checking the container.
            TPPbsCostObjects newCOs = new TPPbsCostObjects();
            newCOs.CostObject = coTPs.ToArray();
            retVal.CostObjects = newCOs;
            return retVal;
        }

        /// <summary>
        /// Writes activities in the order GetAllActivitiesInOrder gives, each with its resources,
        /// their monthly lists and their WBS assignments. Activities is always set, even to an
        /// empty array, because the assignment reader reads inCO.Activities.Activity directly.
        /// </summary>
        private void AddActivitiesToTPWbsCostObject(ref TPPbsCostObject tpCO, EMViewerLib.Domain.PBSTreeCO co)
        {
            List<TPPbsActivity> TPActs = new List<TPPbsActivity>();
            // The ref on tpCO is not needed to change its members, since TPPbsCostObject is
            // modified in place; only the Activities property is replaced.
            foreach (EMViewerLib.Domain.PBSTreeAct act in co.GetAllActivitiesInOrder() )
            {
                TPPbsActivity unit = new TPPbsActivity();

                // Set properties of the Activity
                unit.EstimatedCost = act.EstimatedCost;
                unit.EstimatedCostLabor = act.EstimatedCostLabor;
                unit.Id = act.Id.ToString();
                unit.LaborRequirement = act.LaborRequirement;
                unit.Name = act.Name;
                unit.DefinitionName = act.DefinitionName;
                unit.InternalName = act.InternalName;
                // The activity type is written as the string from GetActivityTypeStr, and
                // GetNewPBSTreeAct passes that string back through SetActivityType.
                unit.ActivityType = act.GetActivityTypeStr();
                unit.Order = act.Order;
                unit.Resources = new TPPbsResources();

                List<TPPbsResource> TPRess = new List<TPPbsResource>();
                foreach (EMViewerLib.Domain.PBSTreeResource res in act.myRes)
                {
                    TPPbsResource newRes = new TPPbsResource();
                    newRes.Name = res.Name;
                    newRes.DefinitionName = res.DefinitionName;
                    newRes.InternalName = res.InternalName;
                    newRes.Id = res.Id.ToString();
                    newRes.EstimatedCost = Convert.ToDecimal( res.EstimatedCost);
                    
                    // The short date is formatted with Global.EngCulture, which reading also
                    // parses with.
                    newRes.StartDate = res.StartDate.ToString("d", Global.EngCulture);

                    // Add EstimatedCostMonths;
                    StringBuilder sb = new StringBuilder();
                    bool bFirst = true;
                    // Monthly values are joined with ';' and no trailing separator. For example,
                    // [100, 250.5] is written as "100;250.5". Values are formatted with
                    // Global.EngCulture.
                    foreach(double cost in res.EstimatedCostMonths)
                    {
                        if (bFirst) bFirst = false;
                        else sb.Append(";");
                        sb.Append(cost.ToString(Global.EngCulture));
                    }
                    // A resource with no monthly costs writes an empty string, and reading splits
                    // that into one empty entry that fails to parse. It comes back as a single
                    // month of 0.
                    newRes.EstimatedCostMonths = sb.ToString();

                    // Add Resource Type
                    SetTPPbsResourceType(ref newRes, res.Type);

                    // Save labor req (both duration and total labor require)
                    if (newRes.ResourceType == TPPbsResourceType.Labor)
                    {
                        // Only labor resources carry a labor requirement; the same ';' join as the
                        // cost months is used.
                        newRes.LaborRequirement = Convert.ToDecimal(res.LaborRequirement);
                        sb = new StringBuilder();
                        bFirst = true;
                        foreach (double lRequire in res.LaborRequirementMonths)
                        {
                            if (bFirst) bFirst = false;
                            else sb.Append(";");
                            sb.Append(lRequire.ToString(Global.EngCulture));
                        }
                        newRes.LaborRequirementMonths = sb.ToString();
                    }
                    else
                    {
                        // When read back, this empty string becomes a one-entry
                        // LaborRequirementMonths list holding 0, as with an empty cost list.
                        newRes.LaborRequirementMonths = string.Empty; // required by the schema
                    }
                    // Add WbsAssignmentElements to list
                    List<TPWbsAssignmentElement> wbsAssignments = new List<TPWbsAssignmentElement>();
                    // Assignments are written in key order of the resource's dictionary, which is
                    // sorted by WBS element id.
                    foreach (KeyValuePair<Guid, EMViewerLib.Domain.PbsTreeWbsAssignmentElement> keyPair in res.AssignmentElements)
                    {
                        EMViewerLib.Domain.PbsTreeWbsAssignmentElement assign = keyPair.Value;
                        TPWbsAssignmentElement newAssign = new TPWbsAssignmentElement();
                        newAssign.WbsElementId = assign.WbsElementId.ToString();
                        newAssign.PercentLabor = assign.PercentLabor;
                        newAssign.PercentNonLabor = assign.PercentNonLabor;
                        // Throws for an assignment whose type is Undefined, so such an assignment
                        // stops the whole save.
                        SetTPWbsAssignmentElementType(ref newAssign, assign.Type);

                        // If type is activity instance, hours may need to be set
                        if( assign.Type == EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance &&
                            assign.HourValueSpecified)
                            newAssign.Hours = assign.Hours;
                        else
                            newAssign.Hours = 0;

                        // Add to list
                        wbsAssignments.Add(newAssign);
                    }

                    // Set the list of assignments to the resource
                    newRes.AssignmentElementList = new TPWbsAssignmentElementList();
                    // Always set, even to an empty array, so every resource in the file has an
                    // assignment list.
                    newRes.AssignmentElementList.WbsAssignmentElement = wbsAssignments.ToArray();

                    // Add resource to list
                    TPRess.Add(newRes);
                }
                unit.Resources.Resource = TPRess.ToArray();

                TPActs.Add(unit);
            }

            tpCO.Activities = new TPPbsActivities();
            tpCO.Activities.Activity = TPActs.ToArray();
        }

        /// <summary>
        /// Walks the XML cost objects in step with an existing PBS tree. Where InternalName and
        /// Order both match, each XML resource's assignments replace those of the domain resource
        /// with the same activity and resource internal names. Children are then paired the same
        /// way and visited recursively, whether or not the current pair matched.
        /// </summary>
        private void AssignAssignmentsFromXml(TPPbsCostObject inCO, EMViewerLib.Domain.WbsTreeNode wbsNode, EMViewerLib.Domain.PBSTreeBase pbsTB, SortedDictionary<Guid,Guid> wbsIdMap = null)
        {
            ///////////////////////////
            // Add activities to co //
            /////////////////////////

            // Assign resources associated with activities
            if (inCO.InternalName == pbsTB.GetCO().InternalName &&
                inCO.Order == pbsTB.GetCO().Order)
            {
                // The Activities container itself is read without a null check, so every cost
                // object in the XML must carry one; BuildPbsFullXmlTree always writes it.
                if(inCO.Activities.Activity != null && inCO.Activities.Activity.Count() >0)
                {
                    List<TPPbsActivity> allActs = new List<TPPbsActivity>(inCO.Activities.Activity);
                    foreach (TPPbsActivity tpAct in allActs)
                    {
                        // Activities are paired by InternalName only; an XML activity with no
                        // domain counterpart, or with no resources, is skipped.
                        EMViewerLib.Domain.PBSTreeAct prAct = pbsTB.GetCO().GetActivityByInternalName(tpAct.InternalName);
                        if (tpAct.Resources != null && tpAct.Resources.Resource != null &&
                            tpAct.Resources.Resource.Count() > 0 &&
                            prAct != null)
                        {
                            List<TPPbsResource> allRess = new List<TPPbsResource>(tpAct.Resources.Resource);
                            foreach (TPPbsResource tpRes in allRess)
                            {
                                EMViewerLib.Domain.PBSTreeResource prRes = prAct.GetResourceByInternalName(tpRes.InternalName);
                                // Unlike a missing activity, a missing resource aborts the whole
                                // walk, and assignments already replaced on earlier resources stay
                                // replaced.
                                if (prRes == null) throw new Exception("Assignment in XML made for Resource not found in PBS");
                                CreateAssignmentsFromXml(tpRes, wbsNode, prRes, wbsIdMap);
                            }
                        }
                    }
                }
            }
  
            //////////////////////////////
            // Try add assignments tp //
            /////////////////////////
            if (inCO.CostObjects.CostObject != null && inCO.CostObjects.CostObject.Count() > 0)
            {
                // Matching is done against the domain children, not by position, so the XML may
                // list children in a different order.
                List<EMViewerLib.Domain.PBSTreeBase> allKids = pbsTB.GetChildren();
                List<TPPbsCostObject> allTPKidCOs = new List<TPPbsCostObject>(inCO.CostObjects.CostObject);
                foreach (TPPbsCostObject kidCO in allTPKidCOs)
                {
                    // A child is identified by the pair Order and InternalName; for example, two
                    // siblings with the same internal name but orders 1 and 2 are told apart by
                    // order.
                    var kids = from q in allKids
                               where q.GetCO().Order == kidCO.Order &&
                               q.GetCO().InternalName == kidCO.InternalName
                               select q;
                    // Exactly one match is required; no match or an ambiguous match leaves that
                    // branch's assignments as they were, with no error.
                    if (kids.Count() == 1)
                    {
                        EMViewerLib.Domain.PBSTreeBase curKid = kids.First();
                        if(curKid == null) 
                            throw new Exception("Assignments from XML file cannot be made: CostObject not cast properly");

                        // The walk recurses whenever a child matches, so deeper matches are found
                        // even below a cost object whose own activities were skipped.
                        AssignAssignmentsFromXml(kidCO, wbsNode, curKid, wbsIdMap);
                    }
                }
            }
        }

        /// <summary>
        /// Creates, assigns, and sets properties for TPWbsAssignmentElements on an Activity resource added from a TPWbs file
        /// </summary>
        /// <param name="inRes"></param>
        /// <param name="wbsNode"></param>
        /// <param name="res"></param>
        /// <param name="wbsIdMap"></param>
        private void CreateAssignmentsFromXml(TPPbsResource inRes, EMViewerLib.Domain.WbsTreeNode wbsNode, EMViewerLib.Domain.PBSTreeResource res, SortedDictionary<Guid,Guid> wbsIdMap)
        {
            // Existing assignments are dropped first, so a resource whose XML list is empty or
            // missing ends up with none.
            res.AssignmentElements.Clear();
            if (inRes.AssignmentElementList != null && inRes.AssignmentElementList.WbsAssignmentElement != null &&
                inRes.AssignmentElementList.WbsAssignmentElement.Count() > 0)
            {
                List<TPWbsAssignmentElement> allAsses = new List<TPWbsAssignmentElement>(inRes.AssignmentElementList.WbsAssignmentElement);
                foreach(TPWbsAssignmentElement inAss in allAsses)
                {
                    // First set up the new assignmentelement
                    EMViewerLib.Domain.PbsTreeWbsAssignmentElement newAss = new PbsTreeWbsAssignmentElement();
                    newAss.PercentLabor = inAss.PercentLabor;
                    newAss.PercentNonLabor = inAss.PercentNonLabor;
                    SetPbsTreeWbsAssignmentElementType(ref newAss, inAss.Type);

                    // Change id if necessary based on id map
                    Guid wbsId = new Guid(inAss.WbsElementId);
                    // Example: with a map entry A -> B, an XML assignment to A is stored under B,
                    // and its name and order are looked up for B in wbsNode; ids not in the map
                    // are kept.
                    if(wbsIdMap != null)
                        if (wbsIdMap.Keys.Contains(wbsId))
                            wbsId = wbsIdMap[wbsId];
                    // The mapped id is the dictionary key, so two XML assignments that resolve to
                    // the same id make SortedDictionary.Add throw ArgumentException.
                    newAss.WbsElementId = wbsId;
                    
                    // Wbs Name
                    newAss.WbsElementName = wbsNode.GetWbsFullNameById(newAss.WbsElementId);

                    // Wbs Order
                    newAss.WbsElementOrder = wbsNode.GetWbsOrder(newAss.WbsElementId);

                    // Add the hours, if relevant
                    if (newAss.Type == EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance && inAss.Hours > 0)
                        newAss.SpecifyHours(inAss.Hours);
                    
                    // Add new assignment
                    res.AssignmentElements.Add(newAss.WbsElementId, newAss);
                }
            }
        }

        /// <summary>
        /// Maps the XML assignment type onto the domain type; any value not listed becomes
        /// Undefined instead of failing, while SetTPWbsAssignmentElementType throws on Undefined
        /// when saving.
        /// </summary>
        private void SetPbsTreeWbsAssignmentElementType(ref EMViewerLib.Domain.PbsTreeWbsAssignmentElement e, TPWbsAssignmentType inType)
        {
            switch (inType)
            {
                case TPWbsAssignmentType.CostObject:
                    e.Type = EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject;
                    break;
                case TPWbsAssignmentType.Global:
                    e.Type = EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global;
                    break;
                case TPWbsAssignmentType.ActivityInstance:
                    e.Type = EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance;
                    break;
                case TPWbsAssignmentType.ResourceInstance:
                    e.Type = EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance;
                    break;
                default:
                    e.Type = EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Undefined;
                    break;
            }
        }
        #endregion

        #region New Objects and Properties

        /// <summary>
        /// Builds one domain cost object with its inputs, metrics, activities and their resources,
        /// but no child cost objects; BuildPbsTree places it in the tree. The XML's TPId becomes Id
        /// and its UniqueId stays separate.
        /// </summary>
        private EMViewerLib.Domain.PBSTreeCO GetNewPBSTreeCO(TPPbsCostObject tpCO, EMViewerLib.Domain.WbsTreeNode wbsNode, LifeCylcleList lcList)
        {
            // The null argument is passed to PBSTreeCO's constructor in the same way the other
            // domain objects here get null.
            EMViewerLib.Domain.PBSTreeCO retVal = new EMViewerLib.Domain.PBSTreeCO(null);

            retVal.Id = new Guid(tpCO.TPId);
            retVal.UniqueId = new Guid(tpCO.UniqueId);
            retVal.Name = tpCO.Name;
            retVal.Order = tpCO.Order;
            retVal.Indent = tpCO.Indent;
            retVal.DefinitionName = tpCO.DefinitionName;
            retVal.InternalName = tpCO.InternalName;

            // Cost and Labor
            retVal.EstimatedCost = tpCO.EstimatedCost;
            // Labor cost and assigned labor requirement start at zero because the XML carries
            // neither for a cost object; only EstimatedCost and LaborRequirement are read.
            retVal.EstimatedCostLabor = 0;
            retVal.LaborRequirement = tpCO.LaborRequirement;
            retVal.LRAssigned = 0;
            retVal.Note = tpCO.Note;

            // Extra
            retVal.isParent = false;

            // Add Inputs
            List<EMViewerLib.Domain.PBSTreeInput> inList = new List<EMViewerLib.Domain.PBSTreeInput>();
            if (tpCO.Inputs != null && tpCO.Inputs.Input != null && tpCO.Inputs.Input.Count() > 0)
            {
                foreach (TPPbsInput curIn in tpCO.Inputs.Input)
                {
                    EMViewerLib.Domain.PBSTreeInput newIn = new EMViewerLib.Domain.PBSTreeInput();
                    newIn.Name = curIn.Name;
                    // The XML input has no separate definition name, so InternalName fills both
                    // DefinitionName and InternalName.
                    newIn.DefinitionName = curIn.InternalName;
                    newIn.InternalName = curIn.InternalName;
                    newIn.Id = new Guid(curIn.Id);
                    newIn.Unit = curIn.Unit;
                    newIn.Value = curIn.Value;
                    newIn.Note = curIn.Note;
                    newIn.IsCurrencyType = curIn.IsCurrencyType;
                    newIn.IsHoursType = curIn.IsHoursType;
                    // The life-cycle flag is looked up by the pair of cost object internal name
                    // and input internal name, using the value set on retVal above.
                    newIn.IsLifeCycle = lcList.IsInputLifeCycle(retVal.InternalName, newIn.InternalName);

                    inList.Add(newIn);
                }
            }
            retVal.SetInputsList(inList);

            // Add Metrics
            List<EMViewerLib.Domain.PBSTreeMetric> metList = new List<EMViewerLib.Domain.PBSTreeMetric>();
            if (tpCO.Metrics != null && tpCO.Metrics.Metric != null && tpCO.Metrics.Metric.Count() > 0)
            {
                foreach (TPPbsMetric curMet in tpCO.Metrics.Metric)
                {
                    EMViewerLib.Domain.PBSTreeMetric newMet = new EMViewerLib.Domain.PBSTreeMetric();
                    newMet.Id = new Guid(curMet.Id);
                    newMet.Name = curMet.Name;
                    newMet.DefinitionName = curMet.InternalName;
                    newMet.InternalName = curMet.InternalName;
                    newMet.Unit = curMet.Unit;
                    newMet.Value = curMet.Value;
                    newMet.IsCurrencyType = curMet.IsCurrencyType;
                    newMet.IsHoursType = curMet.IsHoursType;
                    newMet.IsLifeCycle = lcList.IsMetricLifeCycle(retVal.InternalName, newMet.InternalName);

                    metList.Add(newMet);
                }
            }
            retVal.SetMetrics(metList);
            // Add Activites
            // Convert TPPbsCO to PBSTreeCO
            List<Guid> aList = new List<Guid>();
            // aList keeps the activity order as read from the XML, while nList is keyed and sorted
            // by Guid. Both are needed because sorting by Guid would lose the XML order.
            SortedDictionary<Guid, EMViewerLib.Domain.PBSTreeAct> nList = new SortedDictionary<Guid, EMViewerLib.Domain.PBSTreeAct>();
            if (tpCO.Activities != null && tpCO.Activities.Activity != null && 
                tpCO.Activities.Activity.Count() > 0)
            {
                foreach (TPPbsActivity curAct in tpCO.Activities.Activity)
                {
                    // Each activity gets this cost object's Id as ParentId; a repeated activity Id
                    // makes nList.Add throw ArgumentException.
                    EMViewerLib.Domain.PBSTreeAct newAct = GetNewPBSTreeAct(curAct, retVal.Id, wbsNode);
                    aList.Add(newAct.Id);
                    nList.Add(newAct.Id, newAct);
                }
            }
            // Both lists are set so the cost object can look activities up by id and still list
            // them in file order.
            retVal.SetActList(nList);
            retVal.SetActOrder(aList);

            return retVal;
        }

        /// <summary>
        /// Builds one domain activity and all of its resources, tying the activity to its cost
        /// object through parentId.
        /// </summary>
        private EMViewerLib.Domain.PBSTreeAct GetNewPBSTreeAct(TPPbsActivity xmlAct, Guid parentId, EMViewerLib.Domain.WbsTreeNode wbsNode)
        {
            // Every activity receives the handler's string mapper; this is the only place the
            // mapper is used.
            EMViewerLib.Domain.PBSTreeAct retVal = new EMViewerLib.Domain.PBSTreeAct(myStringMapper, null);
            retVal.Id = new Guid(xmlAct.Id);
            retVal.Name = xmlAct.Name;
            retVal.DefinitionName = xmlAct.DefinitionName;
            retVal.InternalName = xmlAct.InternalName;
            retVal.Order = xmlAct.Order;
            retVal.SetActivityType(xmlAct.ActivityType);
            // parentId is the Id (TPId) of the containing cost object, not its UniqueId.
            retVal.ParentId = parentId;
            retVal.EstimatedCost = xmlAct.EstimatedCost;
            retVal.EstimatedCostLabor = xmlAct.EstimatedCostLabor;
            retVal.LaborRequirement = xmlAct.LaborRequirement;

            // Add Resources
            List<EMViewerLib.Domain.PBSTreeResource> myRess = new List<EMViewerLib.Domain.PBSTreeResource>();
            if (xmlAct.Resources != null && xmlAct.Resources.Resource != null && xmlAct.Resources.Resource.Count() > 0)
            {
                List<TPPbsResource> tpRess = new List<TPPbsResource>(xmlAct.Resources.Resource);
                foreach (TPPbsResource tpRes in tpRess)
                {
                    myRess.Add(GetNewPBSTreeResource(tpRes, wbsNode));
                }
            }
            // myRes is replaced with a new list, empty when the XML activity has no resources.
            retVal.myRes = myRess;
            return retVal;
        }

        /// <summary>
        /// Builds one domain resource: dates and monthly lists are parsed with Global.EngCulture,
        /// matching how they are written. Assignments are read without any id mapping, with names
        /// and orders resolved through wbsNode.
        /// </summary>
        private EMViewerLib.Domain.PBSTreeResource GetNewPBSTreeResource(TPPbsResource xmlRes, EMViewerLib.Domain.WbsTreeNode wbsNode)
        {
            EMViewerLib.Domain.PBSTreeResource retVal = new EMViewerLib.Domain.PBSTreeResource(null);
            retVal.Name = xmlRes.Name;
            retVal.DefinitionName = xmlRes.DefinitionName;
            retVal.InternalName = xmlRes.InternalName;
            retVal.Id = new Guid(xmlRes.Id);
            SetPBSTreeResourceType(ref retVal, xmlRes.ResourceType);
            retVal.EstimatedCost = Convert.ToDouble(xmlRes.EstimatedCost);
            // A start date that does not parse becomes DateTime.MinValue instead of failing the
            // load.
            DateTime sDate = DateTime.MinValue;
            if (!DateTime.TryParse(xmlRes.StartDate, Global.EngCulture, Global.DateStyle, out sDate))
                sDate = DateTime.MinValue;
            retVal.StartDate = sDate;

            // The XML string must be present, since Split is called on it directly. Example:
            // "100;abc;250.5" gives months [100, 0, 250.5], because an entry that does not parse
            // becomes 0 and keeps its slot.
            List<string> allMonths = xmlRes.EstimatedCostMonths.Split(';').ToList();
            foreach(string cost in allMonths)
            {
                double curVal = 0;
                if (!double.TryParse(cost, Global.NumStyle, Global.EngCulture, out curVal))
                    curVal = 0;
                
                retVal.EstimatedCostMonths.Add(curVal);
            }

            // Parsed for every resource type; for a non-labor resource the written empty string
            // comes back as a single 0.
            allMonths = xmlRes.LaborRequirementMonths.Split(';').ToList();
            foreach (string lRequire in allMonths)
            {
                double curVal = 0;
                if (!double.TryParse(lRequire, Global.NumStyle, Global.EngCulture, out curVal))
                    curVal = 0;

                retVal.LaborRequirementMonths.Add(curVal);
            }

            // Set labor requirement**This must be done after Type is assigned and LaborRequirementMonths are assigned
            if( retVal.Type == EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Labor)
                retVal.LaborRequirement = Convert.ToDouble(xmlRes.LaborRequirement);

            // Add Assignments
            SortedDictionary<Guid, EMViewerLib.Domain.PbsTreeWbsAssignmentElement> retList
                        = new SortedDictionary<Guid, EMViewerLib.Domain.PbsTreeWbsAssignmentElement>();
            // The assignment container and its array may both be absent; the resource then keeps
            // an empty assignment dictionary.
            if(xmlRes.AssignmentElementList != null && xmlRes.AssignmentElementList.WbsAssignmentElement != null && xmlRes.AssignmentElementList.WbsAssignmentElement.Count() >0)
            {
                List<TPWbsAssignmentElement> allAss = new List<TPWbsAssignmentElement>(xmlRes.AssignmentElementList.WbsAssignmentElement);
                foreach(TPWbsAssignmentElement curAss in allAss)
                {
                    EMViewerLib.Domain.PbsTreeWbsAssignmentElement newAss = new EMViewerLib.Domain.PbsTreeWbsAssignmentElement();
                    newAss.PercentLabor = curAss.PercentLabor;
                    newAss.PercentNonLabor = curAss.PercentNonLabor;
                    SetPbsTreeWbsAssignmentElementType(ref newAss, curAss.Type);
                    // Used as given, with no wbsIdMap translation, unlike
                    // CreateAssignmentsFromXml.
                    newAss.WbsElementId = new Guid(curAss.WbsElementId);
                    newAss.WbsElementName = wbsNode.GetWbsFullNameById(newAss.WbsElementId);

                    // Add the order
                    newAss.WbsElementOrder = wbsNode.GetWbsOrder(newAss.WbsElementId);

                    // Add the hours (note, specify hours will cause this to be recalcualted every time it is written)
                    if (newAss.Type == EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance && curAss.Hours > 0)
                        newAss.SpecifyHours(curAss.Hours);

                    // Keyed by WBS element id, so two assignments to the same element make Add
                    // throw ArgumentException.
                    retVal.AssignmentElements.Add(newAss.WbsElementId, newAss);
                }
            }
            return retVal;
        }

        /// <summary>
        /// XML resource type to domain type; any value not listed becomes Undefined.
        /// </summary>
        private void SetPBSTreeResourceType(ref EMViewerLib.Domain.PBSTreeResource r, TPPbsResourceType rt)
        {
            switch (rt)
            {
                case TPPbsResourceType.Labor:
                    r.Type = EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Labor;
                    break;
                case TPPbsResourceType.Material:
                    r.Type = EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Material;
                    break;
                case TPPbsResourceType.OtherCost:
                    r.Type = EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.OtherCost;
                    break;
                default:
                    r.Type = EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Undefined;
                    break;
            }
        }

        /// <summary>
        /// Domain assignment type to XML type for saving; Undefined or any value not listed throws,
        /// unlike the reading direction.
        /// </summary>
        private void SetTPWbsAssignmentElementType(ref TPWbsAssignmentElement ele,
            EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type)
        {
            switch (type)
            {
                case EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject:
                    ele.Type = TPWbsAssignmentType.CostObject;
                    break;
                case EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global:
                    ele.Type = TPWbsAssignmentType.Global;
                    break;
                case EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance:
                    ele.Type = TPWbsAssignmentType.ActivityInstance;
                    break;
                case EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance:
                    ele.Type = TPWbsAssignmentType.ResourceInstance;
                    break;
                default:
                    throw new Exception("Wbs Assignment Type not set");
            }
        }

        /// <summary>
        /// Domain resource type to XML type; a value not listed becomes Undefined, so saving never
        /// fails on resource type.
        /// </summary>
        private void SetTPPbsResourceType(ref TPPbsResource r, EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType type)
        {
            switch (type)
            {
                case EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Labor:
                    r.ResourceType = TPPbsResourceType.Labor;
                    break;
                case EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Material:
                    r.ResourceType = TPPbsResourceType.Material;
                    break;
                case EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.OtherCost:
                    r.ResourceType = TPPbsResourceType.OtherCost;
                    break;
                default:
                    r.ResourceType = TPPbsResourceType.Undefined;
                    break;
            }
        }

        #endregion

        /// <summary>
        /// Writes a header-only TPWbs at fullPath with the ExternalViewer launch type and no WBS or
        /// PBS sections. Its name is the file name without extension and its id a fresh GUID.
        /// </summary>
        public void CreateAndSavetpMapFileforBelroTix(string fullPath)
        {
            TPWbs tpWbsClass = new TPWbs();
            // Example: "C:\out\plan.tpmap" gives the name "plan".
            tpWbsClass.Name = Path.GetFileNameWithoutExtension(fullPath);
            tpWbsClass.Id = Guid.NewGuid().ToString();
            tpWbsClass.TargetPath = string.Empty;
            tpWbsClass.Command = string.Empty;
            tpWbsClass.LaunchType = TPWbsLaunchType.ExternalViewer;
            tpWbsClass.CurrencySymbol = string.Empty;
            XmlSerializer ser = new XmlSerializer(tpWbsClass.GetType());
            // This StreamWriter has no explicit encoding, so it writes UTF-8 without a byte order
            // mark, unlike the full save.
            using (StreamWriter dataOut = new StreamWriter(fullPath, false))
            {
                ser.Serialize(dataOut, tpWbsClass);
                dataOut.Flush();
                dataOut.Close();
            }

        }
        /// <summary>
        /// Writes a small launch file: fixed name "Launch", a fresh GUID id, the launch type mapped
        /// from lauchMode and the target path. The assignments and PBS containers are empty, and no
        /// WBS master list is set.
        /// </summary>
        public void CreateLaunchingTPMapFile(LaunchInfo.LaunchMode lauchMode, string tempTPMapFile, string targetPath)
        {
            TPWbs newClass = new TPWbs();
            // The name is the same for every launch file; only the id, launch type and target path
            // vary.
            newClass.Name = "Launch";
            newClass.Id = Guid.NewGuid().ToString();
            newClass.Command = string.Empty;
            newClass.LaunchType = GetTPWbsLaunchTypeFromLaunchInfo( lauchMode);
            newClass.TargetPath = targetPath;
            newClass.CurrencySymbol = string.Empty;
            //////////////////////
            // WBS Master List //
            ////////////////////

            newClass.WbsAssignments = new TPWbsAssignments();

            /////////////////////
            // PBS Master List //
            ///////////////////
            newClass.PBSCostObjects = new TPPbsCostObjects();
            
            // Serialize class to Xml and save to file
            XmlSerializer ser = new XmlSerializer(newClass.GetType());
            // Overwrites tempTPMapFile if it exists, writing UTF-8 without a byte order mark.
            using (StreamWriter dataOut = new StreamWriter(tempTPMapFile, false))
            {
                ser.Serialize(dataOut, newClass);
                dataOut.Flush();
                dataOut.Close();
            }
        }
        /// <summary>
        /// One-to-one translation between the two launch mode enums; any mode not listed maps to
        /// Undefined.
        /// </summary>
        private TPWbsLaunchType GetTPWbsLaunchTypeFromLaunchInfo(LaunchInfo.LaunchMode mode)
        {
            TPWbsLaunchType retVal = TPWbsLaunchType.Undefined;
            switch (mode)
            {
                case LaunchInfo.LaunchMode.ExternalImport:
                    retVal = TPWbsLaunchType.ExternalImport;
                    break;
                case LaunchInfo.LaunchMode.ExternalViewer:
                    retVal = TPWbsLaunchType.ExternalViewer;
                    break;
                case LaunchInfo.LaunchMode.ExternalDump:
                    retVal = TPWbsLaunchType.ExternalDump;
                    break;
                case LaunchInfo.LaunchMode.LaunchWithTemplate:
                    retVal = TPWbsLaunchType.LaunchWithTemplate;
                    break;
                case LaunchInfo.LaunchMode.LaunchWithoutTemplate:
                    retVal = TPWbsLaunchType.LaunchWithoutTemplate;
                    break;
                // The last two non-default cases map onto differently named XML launch types, so
                // the names on the two sides do not always match.
                case LaunchInfo.LaunchMode.MapFromExternalProduct:
                    retVal = TPWbsLaunchType.QDVTPMLoad;
                    break;
                case LaunchInfo.LaunchMode.PatternDialogLaunch:
                    retVal = TPWbsLaunchType.TPMSaveToTPM;
                    break;
                case LaunchInfo.LaunchMode.TargetInOutModule:
                    retVal = TPWbsLaunchType.TargetInOutModule;
                    break;
                case LaunchInfo.LaunchMode.ExternalProductSave:
                    retVal = TPWbsLaunchType.ExternalProductSave;
                    break;
                default:
                    retVal = TPWbsLaunchType.Undefined;
                    break;
            }
            return retVal;
        }

        /// <summary>
        /// Returns, as a string, the XML for a named project with empty header fields and empty WBS
        /// and PBS arrays.
        /// </summary>
        public string GetEmptyPbsWbsXml(string projName)
        {
            TPWbs curModel = new TPWbs();
            curModel.Name = projName;
            curModel.Id = Guid.Empty.ToString();

            curModel.CurrencySymbol = string.Empty;

            curModel.TargetPath = string.Empty;
            curModel.Command = string.Empty;
            curModel.LaunchType = TPWbsLaunchType.Undefined;

            // Both master lists are present but empty, which the readers turn into null trees.
            curModel.WbsMasterList = new TPWbsMasterList();
            curModel.WbsMasterList.WbsElement = new TPWbsElement[0];

            curModel.PBSCostObjects = new TPPbsCostObjects();
            curModel.PBSCostObjects.CostObject = new TPPbsCostObject[0];

            // Serialize class to Xml
            XmlSerializer ser = new XmlSerializer(curModel.GetType());

            // Serializing through a StringWriter makes the XML declaration state utf-16, whatever
            // encoding the string is later saved in.
            StringWriter tPWBSOut = new StringWriter();
            ser.Serialize(tPWBSOut, curModel);
            tPWBSOut.Flush();
            string tPWBSString = tPWBSOut.ToString();
            tPWBSOut.Close();

            return tPWBSString;
        }

        /// <summary>
        /// Same output as SaveFullXmlToFile except for Command, which here holds four fields joined
        /// by "~!~". For example, fields A, B, C, D become "A~!~B~!~C~!~D".
        /// </summary>
        public void CreateTPMapforBelroTixExport(string projName, Guid projId, string currencySymbol,
            WbsTreeNode wbsNode, PBSTreeNode pbsNode,
            List<List<string>> resultData, LaunchInfo li, string fileName)
        {
            TPWbs newClass = new TPWbs();
            newClass.Name = projName;
            newClass.Id = projId.ToString();
            newClass.CurrencySymbol = currencySymbol;
            // With LaunchInfo the fields are the current external product's name, executable path,
            // extension and default name.
            if (li != null)
            {
                StringBuilder command = new StringBuilder();
                command.Append(li.CurExternalProduct.Name);
                command.Append("~!~");
                command.Append(li.CurExternalProduct.ExePath);
                command.Append("~!~");
                command.Append(li.CurExternalProduct.Extension);
                command.Append("~!~");
                command.Append(li.CurExternalProduct.DefaultName);

                newClass.TargetPath = li.TargetFile;
                newClass.Command = command.ToString();
                newClass.LaunchType = GetTPWbsLaunchTypeFromLaunchInfo(li.curLaunchMode);
            }
            else
            {
                // Without LaunchInfo a fixed first field is followed by three "x" placeholders, so
                // the command still has four fields.
                StringBuilder command = new StringBuilder();
                command.Append("ExportToBelroTix");
                command.Append("~!~");
                command.Append("x");
                command.Append("~!~");
                command.Append("x");
                command.Append("~!~");
                command.Append("x");

                newClass.TargetPath = string.Empty;
                newClass.Command = command.ToString();
                newClass.LaunchType = TPWbsLaunchType.Undefined;
            }

            //////////////////////
            // WBS Master List //
            ////////////////////
            newClass.WbsMasterList = new TPWbsMasterList();
            // Same single-root rule as SaveFullXmlToFile; an empty array stands for no WBS tree.
            if (wbsNode != null)
            {
                // A "blank" wbs node should still have a root element, so we will create that here
                TPWbsElement rootEle = BuildWbsXmlTree(wbsNode, resultData);
                newClass.WbsMasterList = new TPWbsMasterList();
                newClass.WbsMasterList.WbsElement = new TPWbsElement[] { rootEle };
            }
            else
            {
                newClass.WbsMasterList.WbsElement = new TPWbsElement[0];
            }

            /////////////////////
            // PBS Master List //
            ///////////////////
            newClass.PBSCostObjects = new TPPbsCostObjects();
            if (pbsNode != null)
            {
                TPPbsCostObject rootCO = BuildPbsFullXmlTree(pbsNode);
                newClass.PBSCostObjects = new TPPbsCostObjects();
                newClass.PBSCostObjects.CostObject = new TPPbsCostObject[] { rootCO };
            }
            else
            {
                newClass.PBSCostObjects.CostObject = new TPPbsCostObject[0];
            }

            // Serialize class to Xml and save to file
            XmlSerializer ser = new XmlSerializer(newClass.GetType());
            // UTF-8 with a byte order mark, overwriting any existing file, as in
            // SaveFullXmlToFile.
            StreamWriter dataOut = new StreamWriter(fileName, false, Encoding.UTF8);

            ser.Serialize(dataOut, newClass);
            dataOut.Flush();
            dataOut.Close();
        }


        /// <summary>
        /// Streams the document from the path or URI in xml and stops reading once both values are
        /// found, without deserializing or validating the rest.
        /// </summary>
        public void GetProjectNameandId(out string projName, out Guid projId, string xml)
        {
            using (XmlReader reader = XmlReader.Create(xml))
            {
                // Defaults are kept when no matching element exists, so a document without Name or
                // Id returns them unchanged.
                projName = string.Empty;
                projId = Guid.Empty;

                bool findName = false;
                bool findId = false;
                // returns true while there are more nodes to read
                while (reader.Read() && !(findId & findName))
                {
                    // find an element node by name...
                    if ( reader.NodeType == XmlNodeType.Element)
                    {
                        // The first element named "Name" in document order wins, at whatever depth
                        // it appears; later Name elements are ignored once findName is set.
                        if ((reader.Name == "Name") && !findName)
                        {
                            // read the next node which will be the text value
                            reader.Read();
                            projName = reader.Value;
                            findName = true;
                        }

                        // The same first-match rule applies to "Id"; reader.Read moves to the next
                        // node, so the value is expected to sit directly inside the element.
                        if ((reader.Name == "Id") && !findId)
                        {
                            // read the next node which will be the text value
                            reader.Read();
                            // new Guid throws FormatException when the text is not a GUID,
                            // including an empty Id element, whose next node has an empty Value.
                            projId = new Guid(reader.Value);
                            findId = true;
                        }
                    }
                }
                // The using block already disposes the reader; this Close releases it as soon as
                // the loop ends.
                reader.Close();
            }
        }
    }
}
