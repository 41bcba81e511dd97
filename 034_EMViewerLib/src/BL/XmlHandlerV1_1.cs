/*
 * Converts between the 1.1 WBS/PBS XML schema objects and the domain WBS and PBS trees, in both
 * directions. On load, the XML is validated against TPWbsV1_1.xsd under appPath and deserialized
 * in one pass. The first master-list element then becomes a root WbsTreeNode, and its children are
 * built recursively. The PBS cost objects either build a new PBS tree or are matched onto an
 * existing one by definition name and order, so that WBS assignments can be attached. The WBS tree
 * is always built first, because each resource assignment looks up its WBS full name and order in
 * it. Saving walks both domain trees back into schema objects and serializes them to a UTF-8 file.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace EMViewerLib.BL
{
    /// <summary>
    /// Implements IXmlHandler for the 1.1 schema. Apart from the string mapper fixed at
    /// construction, it keeps no state between calls, so one instance can handle several loads and
    /// saves in turn. Load methods return new trees; only the assignment path changes an existing
    /// PBS tree.
    /// </summary>
    class XmlHandlerV1_1 : IXmlHandler
    {
        #region Variables

        /// <summary>
        /// Handed to every PBSTreeAct built by GetNewPBSTreeAct; no other method here reads it.
        /// </summary>
        LaunchPadUtility.IStringMapper myStringMapper;

        #endregion


        #region Constructors

        /// <summary>
        /// Stores sm without a null check, so whatever is passed reaches each activity built on
        /// load.
        /// </summary>
        public XmlHandlerV1_1(LaunchPadUtility.IStringMapper sm)
        {
            myStringMapper = sm;
        }
        #endregion

        #region Fill(Allocate) Methods

        /// <summary>
        /// Builds a new WBS tree, then copies resource assignments from the XML onto matching
        /// activities and resources of pbsNode, which is changed in place.
        /// </summary>
        public EMViewerLib.Domain.WbsTreeNode FillWbsNodeFromXml(EMViewerLib.Domain.PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol)
        {
            return InternalFillWbsNodeFromXml(pbsNode, xml, appPath, out currencySymbol, true);
        }

        /// <summary>
        /// Same parse and WBS build as FillWbsNodeFromXml, but pbsNode is never read or changed, so
        /// a caller may pass null.
        /// </summary>
        public EMViewerLib.Domain.WbsTreeNode FillWbsNodeFromXmlNoAssignment(EMViewerLib.Domain.PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol)
        {
            return InternalFillWbsNodeFromXml(pbsNode, xml, appPath, out currencySymbol, false);
        }

        /// <summary>
        /// Order matters: the WBS tree is finished before assignments are copied, because
        /// CreateAssignmentsFromXml resolves each assignment's WBS name and order through retWbs.
        /// </summary>
        private EMViewerLib.Domain.WbsTreeNode InternalFillWbsNodeFromXml(EMViewerLib.Domain.PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol, bool addAssignments)
        {
            string validateErrMsg = string.Empty;
            LaunchPadUtility.XMLSchemaV1_1.TPWbs curWbs = new LaunchPadUtility.XMLSchemaV1_1.TPWbs();
            //Set the schema version that we want to use. Some downloaded files do not carry the correct headers
            xml = xml.Replace("TPWbs.xsd", "TPWbsV1_1.xsd");
            // A schema warning makes the call return false with the last warning's text, and the
            // load stops here. A schema error is rethrown from inside the call instead, so it
            // never reaches this throw.
            if (!DeserializeAndValidateWbsXml(ref curWbs, xml, out validateErrMsg, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateErrMsg));

            //Build the WbsTree
            EMViewerLib.Domain.WbsTreeElement element = new EMViewerLib.Domain.WbsTreeElement();
            // The file must hold at least one master-list element; First throws
            // InvalidOperationException on an empty array. Only the first element becomes the
            // root, and any further top-level elements are ignored.
            LaunchPadUtility.XMLSchemaV1_1.TPWbsElement firstWbs = curWbs.WbsMasterList.WbsElement.First();
            element.Indent = firstWbs.Indent;
            // The root name keeps only the text before the first delimiter match. Example: a name
            // made of A, the delimiter, then B gives a root named A. Contains tests the delimiter
            // literally, but Regex.Split treats it as a pattern, so any regex metacharacters in it
            // act as such. Children keep their full names, because GetNewWbsTreeNode and
            // GetNewWbsTreeLeaf copy Name unchanged.
            if (firstWbs.Name.Contains(EMViewerLib.Domain.Utility.GetDelimiter()))
            {
                string[] splitRes = System.Text.RegularExpressions.Regex.Split(firstWbs.Name, EMViewerLib.Domain.Utility.GetDelimiter());
                element.Name = splitRes[0];
            }
            else
            {
                element.Name = firstWbs.Name;
            }
            element.WbsId = firstWbs.Id;
            element.Order = firstWbs.Order;
            // new Guid throws FormatException when UniqueId is not a GUID string, and that aborts
            // the whole load before any tree is returned.
            element.UniqueId = new Guid(firstWbs.UniqueId);
            EMViewerLib.Domain.WbsTreeNode retWbs = new EMViewerLib.Domain.WbsTreeNode(element);
            // The root is built by hand above; BuildWbsTree then fills its children from the same
            // XML element.
            BuildWbsTree(retWbs, firstWbs);


            //Build the Assignments
            if (addAssignments)
            {
                // Assignments start from the first XML cost object and the root of pbsNode.
                // AssignAssignmentsFromXml walks both trees together from there.
                LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject firstCo = curWbs.PBSCostObjects.CostObject.First();
                AssignAssignmentsFromXml(firstCo, retWbs, pbsNode);
            }
            


            // Set only after everything above succeeds; if anything throws, the caller gets no
            // currency symbol.
            currencySymbol = curWbs.CurrencySymbol;
            return retWbs;
        }

        /// <summary>
        /// Builds both trees fresh from the XML. Either out tree is null when its XML section is
        /// missing or empty, so callers must check both.
        /// </summary>
        public void FillWbsAndPbsNodeFromXml(out EMViewerLib.Domain.WbsTreeNode outWbsTreeNode, out EMViewerLib.Domain.PBSTreeNode outPbsTreeNode, out string currencySymbol, string xml, string appPath, LaunchPadUtility.LifeCylcleList lcList)
        {
            string validateErrMsg = string.Empty;
            LaunchPadUtility.XMLSchemaV1_1.TPWbs curWbs = new LaunchPadUtility.XMLSchemaV1_1.TPWbs();
            // Unlike InternalFillWbsNodeFromXml, the schema file name inside the XML is not
            // rewritten before validation.
            if (!DeserializeAndValidateWbsXml(ref curWbs, xml, out validateErrMsg, appPath))
                throw new Exception(string.Format("Invalid XML: {0}", validateErrMsg));

            //Build the WbsTree
            EMViewerLib.Domain.WbsTreeNode retWbs = null;
            // The guard lets a file with no WBS elements still load its PBS side; retWbs then
            // stays null and is passed on as such.
            if (((curWbs.WbsMasterList != null)) && (curWbs.WbsMasterList.WbsElement != null) && (curWbs.WbsMasterList.WbsElement.Count() > 0))
            {
                EMViewerLib.Domain.WbsTreeElement element = new EMViewerLib.Domain.WbsTreeElement();
                LaunchPadUtility.XMLSchemaV1_1.TPWbsElement firstWbs = curWbs.WbsMasterList.WbsElement.First();
                element.Indent = firstWbs.Indent;
                if (firstWbs.Name.Contains(EMViewerLib.Domain.Utility.GetDelimiter()))
                {
                    string[] splitRes = System.Text.RegularExpressions.Regex.Split(firstWbs.Name, EMViewerLib.Domain.Utility.GetDelimiter());
                    element.Name = splitRes[0];
                }
                else
                {
                    element.Name = firstWbs.Name;
                }
                element.WbsId = firstWbs.Id;
                element.Order = firstWbs.Order;
                element.UniqueId = new Guid(firstWbs.UniqueId);
                // Same root construction as in InternalFillWbsNodeFromXml, including the cut of
                // the root name at the first delimiter.
                retWbs = new EMViewerLib.Domain.WbsTreeNode(element);
                BuildWbsTree(retWbs, firstWbs);
            }

            //Build the PbsTree
            EMViewerLib.Domain.PBSTreeNode retPbs = null;
            if (((curWbs.PBSCostObjects != null)) && (curWbs.PBSCostObjects.CostObject != null) && (curWbs.PBSCostObjects.CostObject.Count() > 0))
            {
                LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject firstCo = curWbs.PBSCostObjects.CostObject.First();
                // The root cost object gets the WBS tree, which may be null, because its resources
                // resolve their assignments against it. Every PBS node and leaf built in this
                // class gets null as the second constructor argument.
                retPbs = new EMViewerLib.Domain.PBSTreeNode(GetNewPBSTreeCO(firstCo, retWbs, lcList), null);
                // BuildPbsTree receives the root already built together with the same XML element,
                // so it only adds children.
                BuildPbsTree(retPbs, retWbs, firstCo, lcList);
            }

            //Set the "OUT" objects
            outWbsTreeNode = retWbs;
            outPbsTreeNode = retPbs;
            currencySymbol = curWbs.CurrencySymbol;
        }

        /// <summary>
        /// Returns null for any input, so a caller must handle a null dictionary.
        /// </summary>
        public SortedDictionary<string, EMViewerLib.Domain.PbsTreeWbsAssignmentElement> GetGenericAssignments(string xml, string appPath, LaunchPadUtility.LifeCylcleList lcList)
        {
            return null;
        }

        #endregion
        #region BUILD Methods


        /// <summary>
        /// Rebuilds wbsNode's children from the XML element. An element whose child list is null or
        /// empty becomes a leaf; any other element becomes a node and is built recursively. Every
        /// element, including leaves, must have a non-null WbsElements container; a null child array
        /// here counts as empty.
        /// </summary>
        void BuildWbsTree(EMViewerLib.Domain.WbsTreeNode wbsNode, LaunchPadUtility.XMLSchemaV1_1.TPWbsElement tpWbsElement)
        {
            wbsNode.GetChildren().Clear(); //Clear out the existing children to start from scratch

            List<LaunchPadUtility.XMLSchemaV1_1.TPWbsElement> kidWbses = new List<LaunchPadUtility.XMLSchemaV1_1.TPWbsElement>(tpWbsElement.WbsElements.WbsElement ?? new LaunchPadUtility.XMLSchemaV1_1.TPWbsElement[0]);
            foreach (LaunchPadUtility.XMLSchemaV1_1.TPWbsElement kidWbs in kidWbses)
            {
                // An element with grandchildren becomes a node and one without becomes a leaf, so
                // the node or leaf choice follows the data at each level. For example, a top-level
                // element with an empty child array becomes a WbsTreeLeaf under the root.
                if ((kidWbs.WbsElements.WbsElement != null) && (kidWbs.WbsElements.WbsElement.Count() > 0))
                {
                    EMViewerLib.Domain.WbsTreeNode newNode = GetNewWbsTreeNode(kidWbs);
                    // The recursion runs before Add, so each subtree is complete when it is
                    // attached; the recursion depth equals the XML nesting depth.
                    BuildWbsTree(newNode, kidWbs);
                    wbsNode.GetChildren().Add(newNode);
                    
                }
                else
                {
                    EMViewerLib.Domain.WbsTreeLeaf newLeaf = GetNewWbsTreeLeaf(kidWbs);
                    wbsNode.GetChildren().Add(newLeaf);
                }
            }
        }

        /// <summary>
        /// Copies Indent, Name, Id, Order and UniqueId straight across. It differs from
        /// GetNewWbsTreeLeaf only in the type it returns, and UniqueId must parse as a GUID.
        /// </summary>
        EMViewerLib.Domain.WbsTreeNode GetNewWbsTreeNode(LaunchPadUtility.XMLSchemaV1_1.TPWbsElement tpEle)
        {
            EMViewerLib.Domain.WbsTreeElement ele = new EMViewerLib.Domain.WbsTreeElement();
            ele.Indent = tpEle.Indent;
            ele.Name = tpEle.Name;
            ele.WbsId = tpEle.Id;
            ele.Order = tpEle.Order;
            ele.UniqueId = new Guid(tpEle.UniqueId);
            EMViewerLib.Domain.WbsTreeNode retNode = new EMViewerLib.Domain.WbsTreeNode(ele);

            return retNode;
        }

        /// <summary>
        /// BuildWbsTree calls this when the element has no child elements; the fields are copied
        /// exactly as for nodes.
        /// </summary>
        EMViewerLib.Domain.WbsTreeLeaf GetNewWbsTreeLeaf(LaunchPadUtility.XMLSchemaV1_1.TPWbsElement tpEle)
        {
            EMViewerLib.Domain.WbsTreeElement ele = new EMViewerLib.Domain.WbsTreeElement();
            ele.Indent = tpEle.Indent;
            ele.Name = tpEle.Name;
            ele.WbsId = tpEle.Id;
            ele.Order = tpEle.Order;
            ele.UniqueId = new Guid(tpEle.UniqueId);
            EMViewerLib.Domain.WbsTreeLeaf retLeaf = new EMViewerLib.Domain.WbsTreeLeaf(ele);

            return retLeaf;
        }

        /// <summary>
        /// This will build a PBSTreeNode from PbsTreeCo.
        /// The WbsTreeNode can be used to build the full name.  This Name needs to be the WBS's Full Name.
        /// </summary>
        /// <param name="pbsNode"></param>
        /// <param name="wbsNode"></param>
        /// <param name="xmlCO"></param>
        /// <param name="lcList"></param>
        void BuildPbsTree(EMViewerLib.Domain.PBSTreeNode pbsNode, EMViewerLib.Domain.WbsTreeNode wbsNode, LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject xmlCO, LaunchPadUtility.LifeCylcleList lcList)
        {
            //This is just a shortcut.  There could be Activities and no children, but this is okay because then we just won't fill anything.
            pbsNode.GetChildren().Clear(); //Clear out the existing children to start from scratch
            // Leaves pbsNode with no children when CostObjects, its array or the array's items are
            // missing. The Count test runs only after the first test has shown that CostObjects
            // and its array are non-null.
            if (!((xmlCO.CostObjects != null) && (xmlCO.CostObjects.CostObject != null)) || (xmlCO.CostObjects.CostObject.Count() == 0))
                return;


            List<LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject> kidCos = new List<LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject>(xmlCO.CostObjects.CostObject);
            foreach (LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject kidCO in kidCos)
            {
                // Uses the same test as above on the child. A child whose CostObjects element
                // exists but holds no items becomes a PBSTreeLeaf, even if it has activities.
                if ((kidCO.CostObjects == null) || (kidCO.CostObjects.CostObject == null) || (kidCO.CostObjects.CostObject.Count() == 0))
                {
                    //This is a leaf
                    EMViewerLib.Domain.PBSTreeCO co = GetNewPBSTreeCO(kidCO, wbsNode, lcList);
                    // Each leaf's cost object is built by GetNewPBSTreeCO, so it still carries its
                    // inputs, metrics and activities from the XML.
                    EMViewerLib.Domain.PBSTreeLeaf leaf = new EMViewerLib.Domain.PBSTreeLeaf(co, null);
                    pbsNode.GetChildren().Add(leaf);
                }
                else
                {
                    //This is a Node
                    EMViewerLib.Domain.PBSTreeCO co = GetNewPBSTreeCO(kidCO, wbsNode, lcList);
                    EMViewerLib.Domain.PBSTreeNode pbsKidNode = new EMViewerLib.Domain.PBSTreeNode(co, null);
                    // The child node is filled before it is added, so its subtree is complete when
                    // attached. Every level gets the same wbsNode, so assignments anywhere in the
                    // PBS resolve against the whole WBS tree.
                    BuildPbsTree(pbsKidNode, wbsNode, kidCO, lcList);
                    pbsNode.GetChildren().Add(pbsKidNode);
                }
            }
        }

        
        /// <summary>
        /// Validates and deserializes in one pass: XmlSerializer reads through a validating
        /// XmlReader, so validation events fire while the object graph is built. The string passed
        /// as fileName is opened by XmlReader.Create. curWbs is replaced by the deserialized
        /// object, so the instance the caller created is discarded.
        /// </summary>
        public static bool DeserializeAndValidateWbsXml(ref LaunchPadUtility.XMLSchemaV1_1.TPWbs curWbs, string fileName, out string validateMessage, string appPath)
        {
            string errMessage = string.Empty;
            bool success = true;

            var schemas = new System.Xml.Schema.XmlSchemaSet();

            // The path is plain concatenation, so appPath needs a trailing separator. Example:
            // appPath "schemas/" gives "schemas/TPWbsV1_1.xsd", while "schemas" would give
            // "schemasTPWbsV1_1.xsd".
            string v2Path = appPath + "TPWbsV1_1.xsd";
            // A null target namespace makes XmlSchemaSet take the namespace from the schema file
            // itself.
            schemas.Add(null, v2Path);
            Exception firstException = null;


            // ReportValidationWarnings sends warnings to the handler below, where they fail the
            // result. ProcessIdentityConstraints enforces the key, unique and keyref rules
            // declared in the schema.
            var settings = new System.Xml.XmlReaderSettings
            {
                Schemas = schemas,
                ValidationType = System.Xml.ValidationType.Schema,
                ValidationFlags = System.Xml.Schema.XmlSchemaValidationFlags.ReportValidationWarnings | System.Xml.Schema.XmlSchemaValidationFlags.ProcessIdentityConstraints
            };
            // The lambda captures success, errMessage and firstException, so its writes during
            // Deserialize are seen by the code after the using block.
            settings.ValidationEventHandler += (sender, args) =>
            {
                // Each warning overwrites errMessage, so when there are several warnings only the
                // last one's text is returned.
                if (args.Severity == System.Xml.Schema.XmlSeverityType.Warning)
                {
                    success = false;
                    errMessage = args.Message;
                }
                else
                {
                    // Only the first error is kept for the rethrow. Later errors still overwrite
                    // errMessage, but that text is never returned, because the throw below runs
                    // first.
                    if (firstException == null)
                    {
                        firstException = args.Exception;
                    }
                    success = false;
                    errMessage = args.Exception.ToString();
                }
            };


            System.Xml.Serialization.XmlSerializer serializer;
            // The using block disposes the reader when deserialization ends, whether it succeeds
            // or throws.
            using (var reader = System.Xml.XmlReader.Create(fileName, settings))
            {
                 serializer = new System.Xml.Serialization.XmlSerializer(typeof(LaunchPadUtility.XMLSchemaV1_1.TPWbs));
                 curWbs = (LaunchPadUtility.XMLSchemaV1_1.TPWbs)serializer.Deserialize(reader);
            }

            // Runs after the reader is closed. Rethrowing with throw firstException resets the
            // exception's stack trace to this method.
            if (firstException != null)
            {
                throw firstException;
            }


            validateMessage = errMessage;
            return success;
        }

        #endregion
        #region SAVE Methods

        /// <summary>
        /// Writes a complete 1.1 document: project name, id and currency, then the WBS tree and the
        /// full PBS tree, each as a one-root array. A null tree is written as an empty array, which
        /// the Count checks in FillWbsAndPbsNodeFromXml read back as a null tree.
        /// </summary>
        public void SaveFullXmlToFile(string projName, Guid projId, string currencySymbol, EMViewerLib.Domain.WbsTreeNode wbsNode, EMViewerLib.Domain.PBSTreeNode pbsNode, List<List<string>> resultData, LaunchPadUtility.LaunchInfo li, string fileName)
        {
            LaunchPadUtility.XMLSchemaV1_1.TPWbs thisWbs = new LaunchPadUtility.XMLSchemaV1_1.TPWbs();

            thisWbs.Name = projName;
            // Guid.ToString gives the hyphenated D format, which new Guid accepts on load.
            thisWbs.Id = projId.ToString();
            thisWbs.CurrencySymbol = currencySymbol;

            thisWbs.WbsMasterList = new LaunchPadUtility.XMLSchemaV1_1.TPWbsMasterList();
            if (wbsNode != null)
            {
                //Save WBS
                LaunchPadUtility.XMLSchemaV1_1.TPWbsElement tpNode = BuildWbsXmlTree(wbsNode);
                thisWbs.WbsMasterList = new LaunchPadUtility.XMLSchemaV1_1.TPWbsMasterList();
                thisWbs.WbsMasterList.WbsElement = new LaunchPadUtility.XMLSchemaV1_1.TPWbsElement[]{tpNode};
            }
            else
            {
                thisWbs.WbsMasterList.WbsElement = new LaunchPadUtility.XMLSchemaV1_1.TPWbsElement[] { };
            }

            //Save PBS
            thisWbs.PBSCostObjects = new LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObjects();
            if(pbsNode != null)
            {
                // BuildPbsFullXmlTree recurses over the whole PBS tree, including activities,
                // resources and their assignments.
                LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject tpPbsNode = BuildPbsFullXmlTree(pbsNode);
                thisWbs.PBSCostObjects = new LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObjects();
                thisWbs.PBSCostObjects.CostObject = new LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject[] { tpPbsNode };
            }
            else
            {
                thisWbs.PBSCostObjects.CostObject = new LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject[] { };
            }


            //Serialized And Save the file!
            var serializer = new System.Xml.Serialization.XmlSerializer(thisWbs.GetType());
            // With append set to false, an existing file is overwritten rather than extended;
            // Encoding.UTF8 makes the writer emit a byte order mark.
            System.IO.StreamWriter f = new System.IO.StreamWriter(fileName, false, System.Text.Encoding.UTF8);
            serializer.Serialize(f, thisWbs);
            f.Flush();
            f.Close();
        }

        /// <summary>
        /// The recursive inverse of BuildWbsTree. It copies the five element fields and then
        /// recurses into the children in GetChildren order, so sibling order in the file follows
        /// the list.
        /// </summary>
        LaunchPadUtility.XMLSchemaV1_1.TPWbsElement BuildWbsXmlTree(EMViewerLib.Domain.WbsTreeBase wbsNode)
        {
            LaunchPadUtility.XMLSchemaV1_1.TPWbsElement retEle = new LaunchPadUtility.XMLSchemaV1_1.TPWbsElement();
            retEle.Id = wbsNode.Id;
            retEle.Indent = wbsNode.Indent;
            retEle.Name = wbsNode.Name;
            retEle.Order = wbsNode.Order;
            retEle.UniqueId = wbsNode.UniqueId.ToString();

            List<LaunchPadUtility.XMLSchemaV1_1.TPWbsElement> kids = new List<LaunchPadUtility.XMLSchemaV1_1.TPWbsElement>();
            foreach (EMViewerLib.Domain.WbsTreeBase kidNode in wbsNode.GetChildren())
            {
                // Null entries in the child list are skipped instead of written.
                if (kidNode == null) continue;
                kids.Add(BuildWbsXmlTree(kidNode));
            }
            // Both branches create a WbsElements container, because BuildWbsTree dereferences
            // WbsElements on every element when the file is read back. Only the array content
            // differs: children or an empty array.
            if (kids.Count() > 0)
            {
                retEle.WbsElements = new LaunchPadUtility.XMLSchemaV1_1.TPWbsElements ();
                retEle.WbsElements.WbsElement = kids.ToArray();
            }
            else
            {
                retEle.WbsElements = new LaunchPadUtility.XMLSchemaV1_1.TPWbsElements();
                retEle.WbsElements.WbsElement = new LaunchPadUtility.XMLSchemaV1_1.TPWbsElement[] { };
            }
            return retEle;
        }

        /// <summary>
        /// Writes a cost object and its whole subtree. Activities, Inputs, Metrics and CostObjects
        /// are always set, even when empty, because AssignAssignmentsFromXml reads Activities and
        /// CostObjects without null checks.
        /// </summary>
        LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject BuildPbsFullXmlTree(EMViewerLib.Domain.PBSTreeBase pbsNode)
        {
            LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject retCI = new LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject();
            EMViewerLib.Domain.PBSTreeCO inCO = pbsNode.GetCO();
            retCI.DefinitionName = inCO.DefinitionName;
            retCI.Indent = inCO.Indent;
            retCI.Name = inCO.Name;
            retCI.Order = inCO.Order;
            // Id goes out as TPId and GetNewPBSTreeCO reads it back from TPId. EstimatedCostLabor
            // is not written, and a loaded cost object starts with it at 0.
            retCI.TPId = inCO.Id.ToString();
            retCI.UniqueId = inCO.UniqueId.ToString();
            retCI.Note = inCO.Note;
            retCI.EstimatedCost = inCO.EstimatedCost;
            retCI.LaborRequirement = inCO.LaborRequirement;
            //Now add the Activities
            AddActivitiesToTPWbsCostObject(ref retCI, inCO);

            //Now add the Inputs
            List<LaunchPadUtility.XMLSchemaV1_1.TPPbsInput> outInputs = new List<LaunchPadUtility.XMLSchemaV1_1.TPPbsInput>();
            List<EMViewerLib.Domain.PBSTreeInput> inInputs = inCO.GetInputs();
            // Only Name is written for each input. On load that one name fills Name,
            // DefinitionName and InternalName, so any difference among those three is lost after a
            // save and load.
            foreach (EMViewerLib.Domain.PBSTreeInput curIn in inInputs)
            {
                LaunchPadUtility.XMLSchemaV1_1.TPPbsInput newInput = new LaunchPadUtility.XMLSchemaV1_1.TPPbsInput();
                newInput.Id = curIn.Id.ToString();
                newInput.Name = curIn.Name;
                newInput.Value = curIn.Value;
                newInput.Unit = curIn.Unit;
                newInput.Note = curIn.Note;
                newInput.IsCurrencyType = curIn.IsCurrencyType;
                newInput.IsHoursType = curIn.IsHoursType;

                outInputs.Add(newInput);
            }
            retCI.Inputs = new LaunchPadUtility.XMLSchemaV1_1.TPPbsInputs();
            retCI.Inputs.Input = outInputs.ToArray();

            //Now add the Metrics
            List<LaunchPadUtility.XMLSchemaV1_1.TPPbsMetric> outMetrics = new List<LaunchPadUtility.XMLSchemaV1_1.TPPbsMetric>();
            // Metrics follow the same pattern as inputs: only Name is kept among the name fields.
            List<EMViewerLib.Domain.PBSTreeMetric> inMetrics = inCO.GetMetrics();
            foreach (EMViewerLib.Domain.PBSTreeMetric curMet in inMetrics)
            {
                LaunchPadUtility.XMLSchemaV1_1.TPPbsMetric newMetric = new LaunchPadUtility.XMLSchemaV1_1.TPPbsMetric();
                newMetric.Id = curMet.Id.ToString();
                newMetric.Name = curMet.Name;
                newMetric.Unit = curMet.Unit;
                newMetric.Value = curMet.Value;
                newMetric.IsCurrencyType = curMet.IsCurrencyType;
                newMetric.IsHoursType = curMet.IsHoursType;
                outMetrics.Add(newMetric);

            }
            retCI.Metrics = new LaunchPadUtility.XMLSchemaV1_1.TPPbsMetrics();
            retCI.Metrics.Metric = outMetrics.ToArray();

            //Now add the children COs
            List<LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject> outKids = new List<LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject>();
            List<EMViewerLib.Domain.PBSTreeBase> kids = pbsNode.GetChildren();
            // Children are written in GetChildren order. AssignAssignmentsFromXml later pairs them
            // with PBS nodes by Order and DefinitionName, not by position.
            foreach (EMViewerLib.Domain.PBSTreeBase kid in kids)
                outKids.Add(BuildPbsFullXmlTree(kid));
            retCI.CostObjects = new LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObjects();
            retCI.CostObjects.CostObject = outKids.ToArray();

            return retCI;
        }

        /// <summary>
        /// Converts every activity of co, in the order GetAllActivitiesInOrder gives, with its
        /// resources and their WBS assignments, and stores the result as tpCO's activity list.
        /// </summary>
        void AddActivitiesToTPWbsCostObject(ref LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject tpCO, EMViewerLib.Domain.PBSTreeCO co)
        {
            List<LaunchPadUtility.XMLSchemaV1_1.TPPbsActivity> outActs = new List<LaunchPadUtility.XMLSchemaV1_1.TPPbsActivity>();
            List<EMViewerLib.Domain.PBSTreeAct> inActs = co.GetAllActivitiesInOrder();

            foreach (EMViewerLib.Domain.PBSTreeAct inAct in inActs)
            {
                LaunchPadUtility.XMLSchemaV1_1.TPPbsActivity nAct = new LaunchPadUtility.XMLSchemaV1_1.TPPbsActivity();
                nAct.EstimatedCost = inAct.EstimatedCost;
                nAct.EstimatedCostLabor = inAct.EstimatedCostLabor;
                nAct.Id = inAct.Id.ToString();
                nAct.LaborRequirement = inAct.LaborRequirement;
                nAct.Name = inAct.Name;
                nAct.Order = inAct.Order;
                nAct.Resources = new LaunchPadUtility.XMLSchemaV1_1.TPPbsResources();
                List<LaunchPadUtility.XMLSchemaV1_1.TPPbsResource> outRes = new List<LaunchPadUtility.XMLSchemaV1_1.TPPbsResource>();
                // Resources are written in myRes order, the same order GetNewPBSTreeAct used when
                // filling myRes on load.
                foreach (EMViewerLib.Domain.PBSTreeResource inRes in inAct.myRes)
                {
                    LaunchPadUtility.XMLSchemaV1_1.TPPbsResource nRes = new LaunchPadUtility.XMLSchemaV1_1.TPPbsResource();
                    nRes.Name = inRes.Name;
                    nRes.Id = inRes.Id.ToString();
                    // Convert.ToDecimal throws OverflowException for a double that is NaN,
                    // infinite or outside the decimal range, and that aborts the save.
                    nRes.EstimatedCost = Convert.ToDecimal(inRes.EstimatedCost);
                    SetTPPbsResourceType(ref nRes, inRes.Type);
                    // A labor requirement is written only for labor resources; other types leave
                    // the schema object's default value.
                    if (nRes.ResourceType == LaunchPadUtility.XMLSchemaV1_1.TPPbsResourceType.Labor)
                        nRes.LaborRequirement = Convert.ToDecimal(inRes.LaborRequirement);

                    List<LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement> inList = new List<LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement>();
                    foreach (KeyValuePair<Guid, EMViewerLib.Domain.PbsTreeWbsAssignmentElement> kvp in inRes.AssignmentElements)
                    {
                        EMViewerLib.Domain.PbsTreeWbsAssignmentElement inEle = kvp.Value;
                        LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement newAssEle = new LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement();
                        newAssEle.WbsElementId = inEle.WbsElementId.ToString();
                        newAssEle.PercentLabor = inEle.PercentLabor;
                        newAssEle.PercentNonLabor = inEle.PercentNonLabor;
                        // Only CostObject, Global, ActivityInstance and ResourceInstance can be
                        // written. Any other assignment type throws here and stops the save.
                        SetTPWbsAssignmentElementType(ref newAssEle, inEle.Type);
                        // Hours are written only for activity assignments that have them
                        // specified; all other assignments get 0. On load, 0 counts as not
                        // specified. Example: specified 5 hours are written as 5 and read back
                        // through SpecifyHours(5), but specified 0 hours come back unspecified.
                        if ((inEle.Type == EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance) && (inEle.HourValueSpecified))
                            newAssEle.Hours = inEle.Hours;
                        else
                            newAssEle.Hours = 0;

                        inList.Add(newAssEle);
                    }

                    // The container is created even when the list is empty, so the load side can
                    // read AssignmentElementList.WbsAssignmentElement.
                    nRes.AssignmentElementList = new LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElementList();
                    nRes.AssignmentElementList.WbsAssignmentElement = inList.ToArray();

                    outRes.Add(nRes);
                }
                nAct.Resources.Resource = outRes.ToArray();
                outActs.Add(nAct);
            }
            // The Activities container is always created, even when there are no activities, so
            // the load side can dereference Activities.
            tpCO.Activities = new LaunchPadUtility.XMLSchemaV1_1.TPPbsActivities();
            tpCO.Activities.Activity = outActs.ToArray();
        }

        /// <summary>
        /// Walks the XML cost-object tree and the existing PBS tree together and copies resource
        /// assignments from the XML onto matching PBS resources. A pair whose DefinitionName or
        /// Order differs gets no assignments, but its XML children are still matched against
        /// pbsTB's children.
        /// </summary>
        void AssignAssignmentsFromXml(LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject inCO, EMViewerLib.Domain.WbsTreeNode wbsNode,  EMViewerLib.Domain.PBSTreeBase pbsTB)
        {
            // Example: an XML cost object with DefinitionName D and Order 2 gives its assignments
            // to the PBS node only if that node's CO also has D and 2.
            if ((inCO.DefinitionName == pbsTB.GetCO().DefinitionName) && (inCO.Order == pbsTB.GetCO().Order))
            {
                // inCO.Activities must be non-null; only its Activity array is checked.
                if ((inCO.Activities.Activity != null) && (inCO.Activities.Activity.Count() > 0))
                {
                    List<LaunchPadUtility.XMLSchemaV1_1.TPPbsActivity> actList = new List<LaunchPadUtility.XMLSchemaV1_1.TPPbsActivity>(inCO.Activities.Activity);
                    foreach (LaunchPadUtility.XMLSchemaV1_1.TPPbsActivity act in actList)
                    {
                        // The XML activity's Name is matched against the activity definition name
                        // on the PBS side.
                        EMViewerLib.Domain.PBSTreeAct pbsAct = pbsTB.GetCO().GetActivityByDefName(act.Name);
                        if ((act.Resources != null) && (act.Resources.Resource != null) && (act.Resources.Resource.Count() > 0))
                        {
                            List<LaunchPadUtility.XMLSchemaV1_1.TPPbsResource> resList = new List<LaunchPadUtility.XMLSchemaV1_1.TPPbsResource>(act.Resources.Resource);
                            foreach (LaunchPadUtility.XMLSchemaV1_1.TPPbsResource res in resList)
                            {
                                EMViewerLib.Domain.PBSTreeResource pbsRes = pbsAct.GetResourceByName(res.Name);
                                // A resource named in the XML but missing from the matched
                                // activity stops the whole import. Assignments already copied onto
                                // earlier resources stay in place.
                                if (pbsRes == null)
                                    throw new Exception("Assignment in XML made for Resource not found in PBS");
                                CreateAssignmentsFromXml(res, wbsNode, pbsRes);
                            }
                        }
                    }
                }
            }

            // inCO.CostObjects must be non-null; files written by BuildPbsFullXmlTree always
            // include it.
            if ((inCO.CostObjects.CostObject != null) && (inCO.CostObjects.CostObject.Count() > 0))
            {
                List<EMViewerLib.Domain.PBSTreeBase> tbList = pbsTB.GetChildren();
                List<LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject> coList = new List<LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject>(inCO.CostObjects.CostObject);
                foreach (LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject kidCO in coList)
                {
                    //Get the two to be next to each other by matching the order and name
                    IEnumerable<EMViewerLib.Domain.PBSTreeBase> query = tbList.Where(q => ((q.GetCO().Order == kidCO.Order) && (q.GetCO().DefinitionName == kidCO.DefinitionName)));
                    // Exactly one PBS child must share both Order and DefinitionName; with none or
                    // with several, that XML subtree is skipped without an error. Example: two PBS
                    // children of definition D at order 1 mean an XML child D at order 1 matches
                    // neither.
                    if (query.Count() == 1)
                    {
                        //There can only be 1; And if there is not the query was not done correctly
                        EMViewerLib.Domain.PBSTreeBase nextPbsTB = query.First();
                        if (nextPbsTB == null)
                            throw new Exception("Assignments from XML file cannot be made: CostObject not cast properly");

                        // The recursion keeps the same wbsNode, so deeper assignments resolve
                        // against the whole WBS tree.
                        AssignAssignmentsFromXml(kidCO, wbsNode, nextPbsTB);
                    }
                }
            }
        }

        /// <summary>
        /// Replaces rather than merges: existing assignments on res are cleared first, so a
        /// resource whose XML list is missing or empty ends up with no assignments.
        /// </summary>
        void CreateAssignmentsFromXml(LaunchPadUtility.XMLSchemaV1_1.TPPbsResource inRes, EMViewerLib.Domain.WbsTreeNode wbsNode, EMViewerLib.Domain.PBSTreeResource res)
        {
            res.AssignmentElements.Clear();
            if ((inRes.AssignmentElementList != null) && (inRes.AssignmentElementList.WbsAssignmentElement != null) && (inRes.AssignmentElementList.WbsAssignmentElement.Count() > 0))
            {
                List<LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement> assEleList = new List<LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement>(inRes.AssignmentElementList.WbsAssignmentElement);
                foreach (LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement ele in assEleList)
                {
                    EMViewerLib.Domain.PbsTreeWbsAssignmentElement newAssEle = new EMViewerLib.Domain.PbsTreeWbsAssignmentElement();
                    newAssEle.PercentLabor = ele.PercentLabor;
                    newAssEle.PercentNonLabor = ele.PercentNonLabor;
                    SetPbsTreeWbsAssignmentElementType(ref newAssEle, ele.Type);
                    // WbsElementId must parse as a GUID. The name and order come from the WBS tree
                    // built for this load, looked up by that id, not from the XML.
                    newAssEle.WbsElementId = new Guid(ele.WbsElementId);
                    newAssEle.WbsElementName = wbsNode.GetWbsFullNameById(newAssEle.WbsElementId);
                    newAssEle.WbsElementOrder = wbsNode.GetWbsOrder(newAssEle.WbsElementId);
                    // Hours are specified only for activity assignments with a positive Hours
                    // value; 0 or less leaves them unspecified.
                    if ((newAssEle.Type == EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance) && (ele.Hours > 0))
                        newAssEle.SpecifyHours(ele.Hours);

                    res.AssignmentElements.Add(newAssEle.WbsElementId, newAssEle);
                }
            }
        }

        /// <summary>
        /// Unknown schema values become Undefined instead of failing. Such an element loads, but
        /// SetTPWbsAssignmentElementType throws on it if the tree is saved again.
        /// </summary>
        void SetPbsTreeWbsAssignmentElementType(ref EMViewerLib.Domain.PbsTreeWbsAssignmentElement e, LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentType inType)
        {
            switch (inType)
            {
                case LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentType.CostObject:
                    e.Type = EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject;
                    break;
                case LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentType.Global:
                    e.Type = EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global;
                    break;
                case LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentType.Activity:
                    e.Type = EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance;
                    break;
                case LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentType.Resource:
                    e.Type = EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance;
                    break;
                default:
                    e.Type = EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Undefined;
                    break;
            }
        }

        /// <summary>
        /// Builds a PBSTreeCO from one XML cost object without its children, which BuildPbsTree
        /// adds. EstimatedCostLabor, LRAssigned and isParent are reset to 0, 0 and false whatever
        /// the file holds.
        /// </summary>
        EMViewerLib.Domain.PBSTreeCO GetNewPBSTreeCO(LaunchPadUtility.XMLSchemaV1_1.TPPbsCostObject tpCO, EMViewerLib.Domain.WbsTreeNode wbsNode, LaunchPadUtility.LifeCylcleList lcList)
        {
            EMViewerLib.Domain.PBSTreeCO retCO = new EMViewerLib.Domain.PBSTreeCO(null);
            // Id must be set before the activity loop below, because each activity gets retCO.Id
            // as its ParentId.
            retCO.Id = new Guid(tpCO.TPId);
            retCO.UniqueId = new Guid(tpCO.UniqueId);
            retCO.Name = tpCO.Name;
            retCO.Order = tpCO.Order;
            retCO.Indent = tpCO.Indent;
            retCO.DefinitionName = tpCO.DefinitionName;
            retCO.EstimatedCost = tpCO.EstimatedCost;
            retCO.EstimatedCostLabor = 0;
            retCO.LaborRequirement = tpCO.LaborRequirement;
            retCO.LRAssigned = 0;
            retCO.Note = tpCO.Note;
            retCO.isParent = false;
            

            List<EMViewerLib.Domain.PBSTreeInput> inputList = new List<EMViewerLib.Domain.PBSTreeInput>();
            if ((tpCO.Inputs != null) && (tpCO.Inputs.Input != null) && (tpCO.Inputs.Input.Count() > 0))
            {
                foreach (LaunchPadUtility.XMLSchemaV1_1.TPPbsInput tpInput in tpCO.Inputs.Input)
                {
                    EMViewerLib.Domain.PBSTreeInput newInput = new EMViewerLib.Domain.PBSTreeInput();
                    newInput.Name = tpInput.Name;
                    // The schema stores one name per input, so it fills all three name fields.
                    newInput.DefinitionName = tpInput.Name;
                    newInput.InternalName = tpInput.Name;
                    newInput.Id = new Guid(tpInput.Id);
                    newInput.Unit = tpInput.Unit;
                    newInput.Value = tpInput.Value;
                    newInput.Note = tpInput.Note;
                    newInput.IsCurrencyType = tpInput.IsCurrencyType;
                    newInput.IsHoursType = tpInput.IsHoursType;

                    // The life-cycle flag comes from lcList, keyed by the cost object's
                    // InternalName and the input name, not from the file.
                    newInput.IsLifeCycle = lcList.IsInputLifeCycle(retCO.InternalName, newInput.InternalName);
                    inputList.Add(newInput);
                }
            }
            retCO.SetInputsList(inputList);

            List<EMViewerLib.Domain.PBSTreeMetric> metList = new List<EMViewerLib.Domain.PBSTreeMetric>();
            if ((tpCO.Metrics != null) && (tpCO.Metrics.Metric != null) && (tpCO.Metrics.Metric.Count() > 0))
            {
                foreach (LaunchPadUtility.XMLSchemaV1_1.TPPbsMetric tpMetric in tpCO.Metrics.Metric)
                {
                    EMViewerLib.Domain.PBSTreeMetric newMetric = new EMViewerLib.Domain.PBSTreeMetric();
                    newMetric.Id = new Guid(tpMetric.Id);
                    newMetric.Name = tpMetric.Name;
                    newMetric.DefinitionName = tpMetric.Name;
                    newMetric.InternalName = tpMetric.Name;

                    newMetric.Unit = tpMetric.Unit;
                    newMetric.Value = tpMetric.Value;
                    newMetric.IsCurrencyType = tpMetric.IsCurrencyType;
                    newMetric.IsHoursType = tpMetric.IsHoursType;
                    // As with inputs, the life-cycle flag for a metric comes from lcList and not
                    // from the XML.
                    newMetric.IsLifeCycle = lcList.IsMetricLifeCycle(retCO.InternalName, newMetric.InternalName);
                    metList.Add(newMetric);               
                }
            }
            retCO.SetMetrics(metList);

            // Activity order is kept in a separate list, because the SortedDictionary orders its
            // entries by Guid, not by position in the file. A duplicate activity Id makes
            // SortedDictionary.Add throw ArgumentException and aborts the load.
            List<Guid> outActIOrder = new List<Guid>();
            SortedDictionary<Guid, EMViewerLib.Domain.PBSTreeAct> outActIList = new SortedDictionary<Guid, EMViewerLib.Domain.PBSTreeAct>();
            if ((tpCO.Activities != null) && (tpCO.Activities.Activity != null) && (tpCO.Activities.Activity.Count() > 0))
            {
                foreach (LaunchPadUtility.XMLSchemaV1_1.TPPbsActivity tpAct in tpCO.Activities.Activity)
                {
                    EMViewerLib.Domain.PBSTreeAct act = GetNewPBSTreeAct(tpAct, retCO.Id, wbsNode);
                    outActIOrder.Add(act.Id);
                    outActIList.Add(act.Id, act);
                }                
            }
            // The dictionary and the order list are set together, so both hold the same ids in the
            // same call.
            retCO.SetActList(outActIList);
            retCO.SetActOrder(outActIOrder); 
            return retCO;
        }

        /// <summary>
        ///Converts the XML Activities Defined in Class to PBSTreeAct to be added to the PBSTreeCO
        /// </summary>
        /// <param name="xmlAct"></param>
        /// <param name="parentId"></param>
        /// <param name="wbsNode"></param>
        /// <returns></returns>
        EMViewerLib.Domain.PBSTreeAct GetNewPBSTreeAct(LaunchPadUtility.XMLSchemaV1_1.TPPbsActivity xmlAct, Guid parentId, EMViewerLib.Domain.WbsTreeNode wbsNode)
        {
            // Every activity gets the shared mapper; null is passed as the second constructor
            // argument for each activity built here.
            EMViewerLib.Domain.PBSTreeAct retAct = new EMViewerLib.Domain.PBSTreeAct(myStringMapper, null);
            retAct.Id = new Guid(xmlAct.Id);
            retAct.Name = xmlAct.Name;
            retAct.Order = xmlAct.Order;
            retAct.ParentId = parentId;
            retAct.EstimatedCost = xmlAct.EstimatedCost;
            retAct.EstimatedCostLabor = xmlAct.EstimatedCostLabor;
            retAct.LaborRequirement = xmlAct.LaborRequirement ;

            List<EMViewerLib.Domain.PBSTreeResource> outRes = new List<EMViewerLib.Domain.PBSTreeResource>();
            if ((xmlAct.Resources != null) && (xmlAct.Resources.Resource != null) && (xmlAct.Resources.Resource.Count() > 0))
            {
                List<LaunchPadUtility.XMLSchemaV1_1.TPPbsResource> inXmlRes = new List<LaunchPadUtility.XMLSchemaV1_1.TPPbsResource>(xmlAct.Resources.Resource);
                foreach (LaunchPadUtility.XMLSchemaV1_1.TPPbsResource nR in inXmlRes)
                {
                    outRes.Add(GetNewPBSTreeResource(nR, wbsNode));
                }
            }

            // myRes keeps the resources in XML order, and AddActivitiesToTPWbsCostObject iterates
            // it in that order on save.
            retAct.myRes = outRes;
            return retAct;
        }

        /// <summary>
        /// Converts the XML Resource to the PBSTreeResource that is used to be added to the PBSTreeAct
        /// </summary>
        /// <param name="xmlRes"></param>
        /// <param name="wbsNode"></param>
        /// <returns></returns>
        EMViewerLib.Domain.PBSTreeResource GetNewPBSTreeResource(LaunchPadUtility.XMLSchemaV1_1.TPPbsResource xmlRes, EMViewerLib.Domain.WbsTreeNode wbsNode)
        {
            // Builds a fresh resource, so unlike CreateAssignmentsFromXml nothing has to be
            // cleared before assignments are added.
            EMViewerLib.Domain.PBSTreeResource retRes = new EMViewerLib.Domain.PBSTreeResource(null);
            retRes.Name = xmlRes.Name;
            retRes.Id = new Guid(xmlRes.Id);
            SetPBSTreeResourceType(ref retRes, xmlRes.ResourceType);
            // Decimal costs become double here and turn back into decimal on save, so values
            // beyond double precision may not round-trip exactly.
            retRes.EstimatedCost = Convert.ToDouble(xmlRes.EstimatedCost) ;
            // The labor requirement is read only for labor resources, matching what the save side
            // writes.
            if (retRes.Type == EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Labor)
                retRes.LaborRequirement = Convert.ToDouble(xmlRes.LaborRequirement);

            //Get the assignments and add them to the dictionary
            if ((xmlRes.AssignmentElementList != null) && (xmlRes.AssignmentElementList.WbsAssignmentElement != null) && (xmlRes.AssignmentElementList.WbsAssignmentElement.Count() > 0))
            {
                List<LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement> inXmlAssEle = new List<LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement>(xmlRes.AssignmentElementList.WbsAssignmentElement);
                foreach (LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement assEle in inXmlAssEle)
                {
                    EMViewerLib.Domain.PbsTreeWbsAssignmentElement outAssEle = new EMViewerLib.Domain.PbsTreeWbsAssignmentElement();
                    outAssEle.PercentLabor = assEle.PercentLabor;
                    outAssEle.PercentNonLabor = assEle.PercentNonLabor;
                    SetPbsTreeWbsAssignmentElementType(ref outAssEle, assEle.Type);
                    outAssEle.WbsElementId = new Guid(assEle.WbsElementId);
                    // The name and order are looked up in wbsNode, which FillWbsAndPbsNodeFromXml
                    // builds before any PBS cost object.
                    outAssEle.WbsElementName = wbsNode.GetWbsFullNameById(outAssEle.WbsElementId);
                    outAssEle.WbsElementOrder = wbsNode.GetWbsOrder(outAssEle.WbsElementId);
                    if ( (outAssEle.Type == EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance) && (assEle.Hours > 0))
                        outAssEle.SpecifyHours(assEle.Hours);

                    retRes.AssignmentElements.Add(outAssEle.WbsElementId, outAssEle);
                }
            }

            return retRes;
        }

        /// <summary>
        /// Unknown schema values map to Undefined, and on save Undefined maps back to the schema's
        /// Undefined, so resource types round-trip without throwing, unlike assignment types.
        /// </summary>
        void SetPBSTreeResourceType(ref EMViewerLib.Domain.PBSTreeResource r, LaunchPadUtility.XMLSchemaV1_1.TPPbsResourceType rt)
        {
            switch (rt)
            {
                case LaunchPadUtility.XMLSchemaV1_1.TPPbsResourceType.Labor:
                    r.Type = EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Labor;
                    break;
                case LaunchPadUtility.XMLSchemaV1_1.TPPbsResourceType.Material:
                    r.Type = EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Material;
                    break;
                case LaunchPadUtility.XMLSchemaV1_1.TPPbsResourceType.OtherCost:
                    r.Type = EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.OtherCost;
                    break;
                default:
                    r.Type = EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Undefined;
                    break;
            }
        }

        /// <summary>
        /// Maps the domain assignment type to the schema type. Any type other than the four listed
        /// throws.
        /// </summary>
        void SetTPWbsAssignmentElementType(ref LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentElement ele, EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type)
        {
            switch (type)
            {
                case EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject:
                    ele.Type = LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentType.CostObject;
                    break;
                case EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global:
                    ele.Type = LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentType.Global;
                    break;
                case EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance:
                    ele.Type = LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentType.Activity;
                    break;
                case EMViewerLib.Domain.PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance:
                    ele.Type = LaunchPadUtility.XMLSchemaV1_1.TPWbsAssignmentType.Resource;
                    break;
                default:
                    throw new Exception("Wbs Assignment Type not set");
            }
        }

        /// <summary>
        /// The inverse of SetPBSTreeResourceType; any domain type outside the three named ones is
        /// written as Undefined.
        /// </summary>
        void SetTPPbsResourceType(ref LaunchPadUtility.XMLSchemaV1_1.TPPbsResource r, EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType type)
        {
            switch (type)
            {
                case EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Labor:
                    r.ResourceType = LaunchPadUtility.XMLSchemaV1_1.TPPbsResourceType.Labor;
                    break;
                case EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.Material:
                    r.ResourceType = LaunchPadUtility.XMLSchemaV1_1.TPPbsResourceType.Material;
                    break;
                case EMViewerLib.Domain.PBSTreeResource.PBSTreeResourceType.OtherCost:
                    r.ResourceType = LaunchPadUtility.XMLSchemaV1_1.TPPbsResourceType.OtherCost;
                    break;
                default:
                    r.ResourceType = LaunchPadUtility.XMLSchemaV1_1.TPPbsResourceType.Undefined;
                    break;
            }
        }

        public void CreateAndSavetpMapFileforBelroTix(string fullPath)
        {

        }

        /// <summary>
        /// Throws on every call; this handler never writes the launching map file.
        /// </summary>
        public void CreateLaunchingTPMapFile(LaunchPadUtility.LaunchInfo.LaunchMode lauchMode, string tempTPMapFile, string targetPath)
        {
            throw new Exception("Use newer version of XMLHandler");
        }
        /// <summary>
        /// Returns an empty string for any projName.
        /// </summary>
        public string GetEmptyPbsWbsXml(string projName)
        {
            return string.Empty;
        }

        public void AddAssignmentsToExistingWbsPBSFromFile(ref EMViewerLib.Domain.PBSTreeNode pbsNode, EMViewerLib.Domain.WbsTreeNode wbsNode, string fileName, string appPath, SortedDictionary<Guid, Guid> wbsIdMap)
        {
            throw new System.NotSupportedException();
        }
        public void CreateTPMapforBelroTixExport(string projName, Guid projId, string currencySymbol, EMViewerLib.Domain.WbsTreeNode wbsNode, EMViewerLib.Domain.PBSTreeNode pbsNode, List<List<string>> resultData, LaunchPadUtility.LaunchInfo li, string fileName)
        {
            throw new System.NotSupportedException("CreateTPMapforBelroTixExport not supported");
        }

        /// <summary>
        /// Both out values are always empty: the name is string.Empty and the id is Guid.Empty,
        /// whatever xml holds.
        /// </summary>
        public void GetProjectNameandId(out string projName, out Guid projId, string xml)
        {
            projName = string.Empty;
            projId = Guid.Empty;
        }
        #endregion
    }
};
