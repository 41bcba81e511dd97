/*
 * Converts between an XML document with a TPWbs root, validated against the TPWbsV1_3.xsd schema
 * found under appPath, and the in-memory WBS and PBS trees. Every load method first calls
 * DeserializeAndValidateWbsXml. It then rebuilds the WBS tree from the first master-list element.
 * After that it either builds a fresh PBS tree or copies resource assignments onto an existing
 * one, matching cost objects by definition name and order. The WBS tree is always built before any
 * PBS data, because each assignment looks up its WBS element's name and order there. The save and
 * export methods walk both trees recursively and write one TPWbs with XmlSerializer.
 */
using System;
using System.Linq;
using System.Text;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.IO;
using EMViewerLib.Domain;
using LaunchPadUtility;
using LaunchPadUtility.XMLSchemaV1_3;

namespace EMViewerLib.BL
{
    /// <summary>
    /// Implements IXmlHandler for this schema version. The only instance state is the string
    /// mapper, so one instance can serve any number of load and save calls.
    /// </summary>
    internal class XmlHandlerV1_3 : IXmlHandler
    {
        /// <summary>
        /// Handed to each PBSTreeAct built in GetNewPBSTreeAct and used nowhere else in this class.
        /// </summary>
        private IStringMapper myStringMapper;

        public XmlHandlerV1_3(IStringMapper sm)
        {
            myStringMapper = sm;
        }

        /// <summary>
        /// Loads the WBS tree and, when the file has PBS cost objects, overwrites resource
        /// assignments on the caller's pbsNode. The file's cost objects are matched to pbsNode's by
        /// definition name and order, not by id.
        /// </summary>
        public WbsTreeNode FillWbsNodeFromXml(PBSTreeNode pbsNode, String xml, String appPath, out string currencySymbol)
        {
            return InternalFillWbsNodeFromXml(pbsNode, xml, appPath, out currencySymbol, true);
        }

        /// <summary>
        /// Loads only the WBS tree; pbsNode is passed through but never read when assignments are
        /// skipped.
        /// </summary>
        public WbsTreeNode FillWbsNodeFromXmlNoAssignment(PBSTreeNode pbsNode, String xml, String appPath, out string currencySymbol)
        {
            return InternalFillWbsNodeFromXml(pbsNode, xml, appPath, out currencySymbol, false);
        }

        /// <summary>
        /// Shared body of the two public WBS loaders. An invalid file throws before any tree is
        /// built. When the master list is absent or empty, the result is null, but currencySymbol
        /// is still taken from the file.
        /// </summary>
        private WbsTreeNode InternalFillWbsNodeFromXml(PBSTreeNode pbsNode, String xml, String appPath, out string currencySymbol, bool addAssignments)
        {
            String errMessage = String.Empty;

            TPWbs curWbs = new TPWbs();
            // The xml argument is handed to XmlReader.Create as a path or URI, not as document
            // text.
            if (!DeserializeAndValidateWbsXml(ref curWbs, xml, out errMessage, appPath))
                throw new Exception(String.Format("Invalid XML: {0}", errMessage));

            //convert to our native format
            WbsTreeNode outWbs = null;
            // Only the first master-list element becomes the root; any further top-level elements
            // are not read. The Count check guarantees that First() has an element.
            if (curWbs.WbsMasterList != null && curWbs.WbsMasterList.WbsElement != null && curWbs.WbsMasterList.WbsElement.Count() > 0)
            {
                
                WbsTreeElement curWbsEle = new WbsTreeElement();
                TPWbsElement tpWbsElement = curWbs.WbsMasterList.WbsElement.First();
                
                curWbsEle.Indent = tpWbsElement.Indent;
                curWbsEle.Name = tpWbsElement.Name;
                curWbsEle.WbsId = tpWbsElement.Id;
                curWbsEle.Order = tpWbsElement.Order;
                // new Guid throws FormatException when UniqueId is not GUID text, which aborts the
                // whole load.
                curWbsEle.UniqueId = new Guid(tpWbsElement.UniqueId);
                curWbsEle.BottomsUpCost = tpWbsElement.ProvidedCost;
                outWbs = new WbsTreeNode(curWbsEle);
                // The root is always a WbsTreeNode, even with no children, whereas BuildWbsTree
                // turns childless inner elements into leaves.
                BuildWbsTree(outWbs, tpWbsElement);
            }
            if (curWbs.PBSCostObjects != null)
            {
                // Assignments need outWbs, because CreateAssignmentsFromXml resolves each WBS
                // element's full name and order through it.
                if (addAssignments)
                {
                    if (curWbs.PBSCostObjects.CostObject != null && outWbs != null)
                    {
                        TPPbsCostObject tpCO = curWbs.PBSCostObjects.CostObject.First();
                        // A null id map means that WBS ids from the file are used exactly as
                        // stored.
                        AssignAssignmentsFromXml(tpCO, outWbs, pbsNode, null);
                    }
                }
            }
            // Set on every successful path, including the one where no WBS tree was built.
            currencySymbol = curWbs.CurrencySymbol;

            return outWbs;
        }

        /// <summary>
        /// Re-reads a file and replaces assignments on an existing PBS tree, resolving WBS names
        /// against the given wbsNode. Entries in wbsIdMap translate a WBS id found in the file
        /// (key) into the id used by wbsNode (value). Nothing changes when the file has no cost
        /// objects or when either tree is null. pbsNode is passed by ref but is not reassigned
        /// here.
        /// </summary>
        public void AddAssignmentsToExistingWbsPBSFromFile(ref PBSTreeNode pbsNode, WbsTreeNode wbsNode, string fileName, string appPath, SortedDictionary<Guid,Guid> wbsIdMap)
        {
            String errMessage = String.Empty;

            TPWbs curWbs = new TPWbs();
            if (!DeserializeAndValidateWbsXml(ref curWbs, fileName, out errMessage, appPath))
                throw new Exception(String.Format("Invalid XML: {0}", errMessage));

            if (curWbs.PBSCostObjects != null)
            {
                if (curWbs.PBSCostObjects.CostObject != null && wbsNode != null && pbsNode != null)
                {
                    TPPbsCostObject tpCO = curWbs.PBSCostObjects.CostObject.First();
                    AssignAssignmentsFromXml(tpCO, wbsNode, pbsNode, wbsIdMap);
                }
            }
        }

        /// <summary>
        /// Builds both trees from one file. Either output is null when its section is missing or
        /// empty. lcList decides which inputs and metrics are flagged as life-cycle values.
        /// </summary>
        public void FillWbsAndPbsNodeFromXml(out WbsTreeNode outWbsTreeNode, out PBSTreeNode outPbsTreeNode,out string currencySymbol, String xml, string appPath, LifeCylcleList lcList)
        {
            String errMessage = String.Empty;

            TPWbs curWbs = new TPWbs();
            if (!DeserializeAndValidateWbsXml(ref curWbs, xml, out errMessage, appPath))
                throw new Exception(String.Format("Invalid XML: {0}", errMessage));

            WbsTreeNode outWbs = null;
            // Same root construction as in InternalFillWbsNodeFromXml. It must come first so that
            // outWbs exists when the PBS assignment elements look up WBS names.
            if (curWbs.WbsMasterList != null && curWbs.WbsMasterList.WbsElement != null && curWbs.WbsMasterList.WbsElement.Count() > 0)
            {
                WbsTreeElement curWbsEle = new WbsTreeElement();
                TPWbsElement tpWbsElement = curWbs.WbsMasterList.WbsElement.First();
                curWbsEle.Indent = tpWbsElement.Indent;
                curWbsEle.Name = tpWbsElement.Name;
                curWbsEle.WbsId = tpWbsElement.Id;
                curWbsEle.Order = tpWbsElement.Order;
                curWbsEle.UniqueId = new Guid(tpWbsElement.UniqueId);
                curWbsEle.BottomsUpCost = tpWbsElement.ProvidedCost;
                outWbs = new WbsTreeNode(curWbsEle);
                BuildWbsTree(outWbs, tpWbsElement);
            }

            PBSTreeNode outPBS = null;
            if (curWbs.PBSCostObjects != null && curWbs.PBSCostObjects.CostObject != null && curWbs.PBSCostObjects.CostObject.Count() > 0)
            {
                TPPbsCostObject tpCO = curWbs.PBSCostObjects.CostObject.First();
                // GetNewPBSTreeCO reads the root's inputs, metrics, activities, resources and
                // assignments. BuildPbsTree then adds the child cost objects below it, reading
                // each child the same way.
                outPBS = new PBSTreeNode(GetNewPBSTreeCO(tpCO, outWbs, lcList), null);
                BuildPbsTree(outPBS, outWbs, tpCO,lcList);
            }
            outWbsTreeNode = outWbs;
            outPbsTreeNode = outPBS;
            currencySymbol = curWbs.CurrencySymbol;
        }

    

        /// <summary>
        /// Builds a complete PBS tree only as an intermediate and returns whatever
        /// PBSTreeNode.GetGenericAssignments collects from it into a string-keyed dictionary.
        /// Unlike FillWbsAndPbsNodeFromXml, a file with no cost objects is an error here.
        /// </summary>
        public SortedDictionary<string, PbsTreeWbsAssignmentElement> GetGenericAssignments(string xml, string appPath, LifeCylcleList lcList)
        {
            String errMessage = String.Empty;

            TPWbs curWbs = new TPWbs();
            if (!DeserializeAndValidateWbsXml(ref curWbs, xml, out errMessage, appPath))
                throw new Exception(String.Format("Invalid XML: {0}", errMessage));

            WbsTreeNode outWbs = null;
            if (curWbs.WbsMasterList != null && curWbs.WbsMasterList.WbsElement != null && curWbs.WbsMasterList.WbsElement.Count() > 0)
            {
                WbsTreeElement curWbsEle = new WbsTreeElement();
                TPWbsElement tpWbsElement = curWbs.WbsMasterList.WbsElement.First();
                curWbsEle.Indent = tpWbsElement.Indent;
                curWbsEle.Name = tpWbsElement.Name;
                curWbsEle.WbsId = tpWbsElement.Id;
                curWbsEle.Order = tpWbsElement.Order;
                curWbsEle.UniqueId = new Guid(tpWbsElement.UniqueId);
                curWbsEle.BottomsUpCost = tpWbsElement.ProvidedCost;
                outWbs = new WbsTreeNode(curWbsEle);
                BuildWbsTree(outWbs, tpWbsElement);
            }
            // Missing, null or empty cost-object lists all lead to this exception, so later code
            // can call First() without a further check.
            if (curWbs.PBSCostObjects == null || curWbs.PBSCostObjects.CostObject == null || curWbs.PBSCostObjects.CostObject.Count() < 1)
                throw new Exception("Xml does not contain any PBS elements.");

            TPPbsCostObject tpCO = curWbs.PBSCostObjects.CostObject.First();
            PBSTreeNode outPBS = new PBSTreeNode(GetNewPBSTreeCO(tpCO, outWbs, lcList), null);
            BuildPbsTree(outPBS, outWbs, tpCO, lcList);

            SortedDictionary<string, PbsTreeWbsAssignmentElement> outDict = new SortedDictionary<string, PbsTreeWbsAssignmentElement>();

            // The dictionary starts empty and is filled through the ref parameter.
            outPBS.GetGenericAssignments(ref outDict);

            return outDict;
        }

        // Populates WbsTreeNode based on TPWbsElement
        private void BuildWbsTree(WbsTreeNode wbsNode, TPWbsElement tpWbsElement)
        {
            // Clearing first makes a repeated call replace the children instead of appending to
            // them. An element with sub-elements becomes a WbsTreeNode and is recursed into; an
            // element without them becomes a WbsTreeLeaf. For example, for A with children B
            // (which holds C) and D, A gets node B with leaf C, then leaf D, in file order.
            wbsNode.GetChildren().Clear();

            // A null element array is treated as empty, so the loop simply runs zero times.
            List<TPWbsElement> subEleLst = new List<TPWbsElement>(tpWbsElement.WbsElements.WbsElement ?? new TPWbsElement[0]);
            List<WbsTreeBase> theChildren = new List<WbsTreeBase>();

            foreach (TPWbsElement tpEle in subEleLst)
            {
                if (tpEle.WbsElements.WbsElement != null && tpEle.WbsElements.WbsElement.Count() > 0)
                {
                    WbsTreeNode newNode = GetNewWbsTreeNode(tpEle);
                    BuildWbsTree(newNode, tpEle);
                    wbsNode.GetChildren().Add(newNode);
                }
                else
                {
                    WbsTreeLeaf newLeaf = GetNewWbsTreeLeaf(tpEle);
                    wbsNode.GetChildren().Add(newLeaf);
                }
            }
        }

        // Translates TPWbsElement into a WbsTreeNode
        private WbsTreeNode GetNewWbsTreeNode(TPWbsElement tpEle)
        {
            // Copies the same six fields as the root and the leaf builder. The node is returned
            // without children; BuildWbsTree fills them in afterwards.
            WbsTreeElement curWbsEle = new WbsTreeElement();
            curWbsEle.Indent = tpEle.Indent;
            curWbsEle.Name = tpEle.Name;
            curWbsEle.WbsId = tpEle.Id;
            curWbsEle.Order = tpEle.Order;
            curWbsEle.UniqueId = new Guid(tpEle.UniqueId);
            curWbsEle.BottomsUpCost = tpEle.ProvidedCost;
            WbsTreeNode returnNode = new WbsTreeNode(curWbsEle);
            return returnNode;
        }

        // Translates TPWbsElement into a WbsTreeLeaf
        private WbsTreeLeaf GetNewWbsTreeLeaf(TPWbsElement tpEle)
        {
            // Must copy the same fields as GetNewWbsTreeNode, so that an element looks the same
            // whether it ends up as a node or as a leaf.
            WbsTreeElement curWbsEle = new WbsTreeElement();
            curWbsEle.Indent = tpEle.Indent;
            curWbsEle.Name = tpEle.Name;
            curWbsEle.WbsId = tpEle.Id;
            curWbsEle.Order = tpEle.Order;
            curWbsEle.UniqueId = new Guid(tpEle.UniqueId);
            curWbsEle.BottomsUpCost = tpEle.ProvidedCost;
            WbsTreeLeaf returnLeaf = new WbsTreeLeaf(curWbsEle);
            return returnLeaf;
        }

        // Populates PbsTreeNode based on TPPbsCostObject.  Requires WbsTreeNode for looking up WBS Assignments
        private void BuildPbsTree(PBSTreeNode pbsNode, WbsTreeNode wbsNode, TPPbsCostObject xmlCO, LifeCylcleList lcList)
        {
            // Children are cleared before the early return, so a cost object without sub-objects
            // always leaves pbsNode with no children.
            pbsNode.GetChildren().Clear();
            if (xmlCO.CostObjects == null || xmlCO.CostObjects.CostObject == null || xmlCO.CostObjects.CostObject.Count() == 0)
            {
                return;
            }
            List<TPPbsCostObject> kidCOList = new List<TPPbsCostObject>(xmlCO.CostObjects.CostObject);
            foreach (TPPbsCostObject kidCO in kidCOList)
            {
                // A child with no sub-objects becomes a PBSTreeLeaf; otherwise it becomes a
                // PBSTreeNode and is recursed into. Both kinds go through GetNewPBSTreeCO, so
                // activities, resources and assignments are read at every depth.
                if (kidCO.CostObjects == null || kidCO.CostObjects.CostObject == null || kidCO.CostObjects.CostObject.Count() == 0)
                {
                    PBSTreeCO newCO = GetNewPBSTreeCO(kidCO, wbsNode, lcList);
                    PBSTreeLeaf newLeaf = new PBSTreeLeaf(newCO, null);
                    pbsNode.GetChildren().Add(newLeaf);
                }
                else
                {
                    PBSTreeCO newCO = GetNewPBSTreeCO(kidCO, wbsNode, lcList);
                    PBSTreeNode newNode = new PBSTreeNode(newCO, null);
                    BuildPbsTree(newNode, wbsNode, kidCO, lcList);
                    pbsNode.GetChildren().Add(newNode);
                }
            }
        }
        
        //Validation
        public static bool DeserializeAndValidateWbsXml(ref TPWbs curWbs, string fileName, out string validateMessage, string appPath)
        {
            // Validation runs inside the same pass as deserialization, because the serializer
            // reads through a validating reader. Schema errors are collected and the first one is
            // rethrown after reading, so they surface as exceptions. Warnings only set the result
            // to false and supply the message that callers wrap in "Invalid XML".
            string errMessage = string.Empty;
            bool success = true;

            XmlSchemaSet schema = new XmlSchemaSet();
            // The schema path is plain string concatenation, so appPath needs its trailing
            // separator. For example, "bin/" gives "bin/TPWbsV1_3.xsd", but "bin" gives
            // "binTPWbsV1_3.xsd".
            string schemaName = appPath + @"TPWbsV1_3.xsd";
            // A null target namespace makes the set take the one declared in the schema file
            // itself. The schema is loaded at this point, so an unreadable schema throws before
            // the document is opened.
            schema.Add(null, schemaName);

            Exception firstException = null;

            // ReportValidationWarnings routes warnings to the handler below.
            // ProcessIdentityConstraints makes key, unique and keyref rules in the schema count
            // during validation.
            XmlReaderSettings settings = new XmlReaderSettings
            {
                Schemas = schema,
                ValidationType = ValidationType.Schema,
                ValidationFlags = XmlSchemaValidationFlags.ReportValidationWarnings
                              | XmlSchemaValidationFlags.ProcessIdentityConstraints
            };
            // The lambda captures the local variables success, errMessage and firstException, so
            // whatever it sets is visible after the reader finishes.
            settings.ValidationEventHandler += (sender, args) =>
            {
                var severityType = args.Severity;
                if (severityType == XmlSeverityType.Warning)
                {
                    success = false;
                    errMessage = args.Message;
                }
                else
                {
                    if (firstException == null)
                    {
                        firstException = args.Exception;
                    }
                    success = false;
                    // errMessage is overwritten on every event, so the returned message is the
                    // last one reported, while firstException keeps the first error.
                    errMessage = args.Exception.ToString();
                }
            };

            using (XmlReader reader = XmlReader.Create(fileName, settings))
            {
                // Assigning through ref replaces the caller's placeholder TPWbs with the
                // deserialized one.
                XmlSerializer serializer = new XmlSerializer(typeof(TPWbs));
                curWbs = (TPWbs)serializer.Deserialize(reader);
            }

            if (firstException != null)
            {
                throw firstException;
            }
            validateMessage = errMessage;
            return success;
        }

        /// <summary>
        /// Builds a TPWbs from the trees and overwrites fileName with it. Each WBS element is
        /// paired with its row from resultData, matched by UniqueId. A null tree still produces its
        /// container holding an empty array, so both sections are always present in the output.
        /// With no launch info, the target path and command are empty and the launch type is None.
        /// </summary>
        public void SaveFullXmlToFile(string projName, Guid projId, string currencySymbol, WbsTreeNode wbsNode, PBSTreeNode pbsNode, List<List<string>> resultData, LaunchInfo li, string fileName)
        {
            TPWbs curWbs = new TPWbs();
            curWbs.Name = projName;
            curWbs.Id = projId.ToString();
            curWbs.CurrencySymbol = currencySymbol;
            
            if (li != null)
            {
                curWbs.TargetPath = li.TargetFile;
                curWbs.Command = string.Empty;
                // Command stays empty on this path; only the export method fills it.
                curWbs.LaunchType = GetTPWbsLaunchTypeFromLaunchInfo(li.curLaunchMode);
            }
            else
            {
                curWbs.TargetPath = string.Empty;
                curWbs.Command = string.Empty;
                curWbs.LaunchType = TPWbsLaunchType.None;
            }
            curWbs.WbsMasterList = new TPWbsMasterList();
            if (wbsNode != null)
            {
                // The whole WBS tree is written as a single top-level element, which is the one
                // element the loaders read back.
                TPWbsElement topWbsElement = BuildWbsXmlTree(wbsNode, resultData);
                curWbs.WbsMasterList = new TPWbsMasterList();
                curWbs.WbsMasterList.WbsElement = new TPWbsElement[] { topWbsElement };
            }
            else
            {
                curWbs.WbsMasterList.WbsElement = new TPWbsElement[0];
            }
            curWbs.PBSCostObjects = new TPPbsCostObjects();
            if (pbsNode != null)
            {
                TPPbsCostObject topCO = BuildPbsFullXmlTree(pbsNode);
                curWbs.PBSCostObjects = new TPPbsCostObjects();
                curWbs.PBSCostObjects.CostObject = new TPPbsCostObject[] { topCO };
            }
            else
            {
                curWbs.PBSCostObjects.CostObject = new TPPbsCostObject[0];
            }

            XmlSerializer writer = new XmlSerializer(curWbs.GetType());
            // Encoding.UTF8 makes the StreamWriter write a byte-order mark before the XML.
            StreamWriter sw = new StreamWriter(fileName, false, Encoding.UTF8);
            writer.Serialize(sw, curWbs);
            sw.Flush();
            sw.Close();
        }

        private TPWbsElementResult GetWbsResultFromData(List<List<string>> resultData, Guid Id)
        {
            TPWbsElementResult returnResult = new TPWbsElementResult();
            // Guid.ToString() yields the lowercase hyphenated form, and the comparison is ordinal,
            // so column 0 must be in that same form to match.
            IEnumerable<List<string>> matches = resultData.Where(x => x[0] == Id.ToString());
            if (matches.Count() == 1)
            {
                returnResult.TotalCost = Convert.ToDouble(matches.First()[1]);
                returnResult.StartDate = matches.First()[2];
                returnResult.LaborCostFiscalYear = matches.First()[3];
                returnResult.LaborCost = Convert.ToDouble(matches.First()[4]);
                returnResult.LaborRequirementFiscalYear = matches.First()[5];
                returnResult.LaborRequirement = Convert.ToDouble(matches.First()[6]);
                returnResult.NonLaborCostFiscalYear = matches.First()[7];
                returnResult.NonLaborCost = Convert.ToDouble(matches.First()[8]);
            }
            else
            {
                returnResult.TotalCost = 0;
                returnResult.StartDate = string.Empty;
                returnResult.LaborCostFiscalYear = string.Empty;
                returnResult.LaborCost = 0;
                returnResult.LaborRequirementFiscalYear = string.Empty;
                returnResult.LaborRequirement = 0;
                returnResult.NonLaborCostFiscalYear = string.Empty;
                returnResult.NonLaborCost = 0;
            }
            return returnResult;
        }

        /// <summary>
        /// Recursively mirrors the WBS tree. Every element gets exactly one WbsResult, filled from
        /// resultData or left zero. Null children are skipped. BottomsUpCost is cast to double for
        /// the file.
        /// </summary>
        private TPWbsElement BuildWbsXmlTree(WbsTreeBase wbsNode, List<List<string>> resultData)
        {
            TPWbsElement returnEle = new TPWbsElement();
            returnEle.Id = wbsNode.Id;
            returnEle.Indent = wbsNode.Indent;
            returnEle.Name = wbsNode.Name;
            returnEle.Order = wbsNode.Order;
            returnEle.UniqueId = wbsNode.UniqueId.ToString();
            returnEle.ProvidedCost = (double)wbsNode.BottomsUpCost;

            TPWbsElementResult myRes = new TPWbsElementResult();
            returnEle.WbsResults = new TPWbsElementResults();
            TPWbsElementResult myResult = GetWbsResultFromData(resultData, wbsNode.UniqueId);
            returnEle.WbsResults.WbsResult = new List<TPWbsElementResult> { myResult }.ToArray();

            List<TPWbsElement> childEleList = new List<TPWbsElement>();
            foreach (WbsTreeBase child in wbsNode.GetChildren())
            {
                if (child != null)
                {
                    childEleList.Add(BuildWbsXmlTree(child, resultData));
                }
            }
            // Both branches leave WbsElements non-null, so leaves carry an empty container rather
            // than none.
            if (childEleList.Count() > 0)
            {
                returnEle.WbsElements = new TPWbsElements();
                returnEle.WbsElements.WbsElement = childEleList.ToArray();
            }
            else
            {
                returnEle.WbsElements = new TPWbsElements();
                TPWbsElement[] childArray = new TPWbsElement[0];
                returnEle.WbsElements.WbsElement = childArray;
            }
            return returnEle;
        }

        /// <summary>
        /// Recursively mirrors a PBS subtree into cost objects, the reverse of GetNewPBSTreeCO.
        /// Null notes and null input or metric values are written as empty strings. Every level
        /// writes a CostObjects container, and a leaf's container is empty.
        /// </summary>
        private TPPbsCostObject BuildPbsFullXmlTree(PBSTreeBase pbsNode)
        {

            TPPbsCostObject returnCO = new TPPbsCostObject();

            // First, set all the easy stuff.
            PBSTreeCO curCO = pbsNode.GetCO();
            returnCO.DefinitionName = curCO.DefinitionName;
            returnCO.Indent = curCO.Indent;
            returnCO.Name = curCO.Name;
            returnCO.Order = curCO.Order;
            // The cost object's Id is stored as TPId, the field GetNewPBSTreeCO reads back into
            // Id.
            returnCO.TPId = curCO.Id.ToString();
            returnCO.UniqueId = curCO.UniqueId.ToString();
            if (curCO.Note == null)
            {
                returnCO.Note = string.Empty;
            }
            else
            {
                returnCO.Note = curCO.Note;
            }
            returnCO.EstimatedCost = curCO.EstimatedCost;
            returnCO.LaborRequirement = curCO.LaborRequirement;

            // Add the activities of this CO
            AddActivitiesToTPWbsCostObject(ref returnCO, curCO);

            // Populate Inputs
            List<TPPbsInput> inLst = new List<TPPbsInput>();
            // Inputs are written in the order GetInputs returns them, and metrics below in
            // GetMetrics order.
            List<PBSTreeInput> coInList = curCO.GetInputs();
            foreach (PBSTreeInput curIn in coInList)
            {
                TPPbsInput newIn = new TPPbsInput();
                newIn.Id = curIn.Id.ToString();
                newIn.Name = curIn.Name;
                if (curIn.Value == null)
                {
                    newIn.Value = string.Empty;
                }
                else
                {
                    newIn.Value = curIn.Value;
                }
                newIn.Unit = curIn.Unit;
                newIn.Note = curIn.Note;
                newIn.IsCurrencyType = curIn.IsCurrencyType;
                newIn.IsHoursType = curIn.IsHoursType;


                inLst.Add(newIn);

            }
            returnCO.Inputs = new TPPbsInputs();
            returnCO.Inputs.Input = inLst.ToArray();

            // Populate Metrics
            List<TPPbsMetric> metLst = new List<TPPbsMetric>();
            List<PBSTreeMetric> coMetricInList = curCO.GetMetrics();
            foreach (PBSTreeMetric curMet in coMetricInList)
            {
                TPPbsMetric newInMet = new TPPbsMetric();
                newInMet.Id = curMet.Id.ToString();
                newInMet.Name = curMet.Name;
                newInMet.Unit = curMet.Unit;
                if (curMet.Value == null)
                {
                    newInMet.Value = string.Empty;
                }
                else
                {
                    newInMet.Value = curMet.Value;
                }
                newInMet.IsCurrencyType = curMet.IsCurrencyType;
                newInMet.IsHoursType = curMet.IsHoursType;
                metLst.Add(newInMet);
            }

            returnCO.Metrics = new TPPbsMetrics();
            returnCO.Metrics.Metric = metLst.ToArray();

            // Add the child CO's of this pbsNode
            List<TPPbsCostObject> xmlCoLst = new List<TPPbsCostObject>();
            List<PBSTreeBase> kidCOLst = pbsNode.GetChildren();
            foreach (PBSTreeBase co in kidCOLst)
            {
                // Recursion follows GetChildren order, so sibling order in the file matches the
                // tree.
                xmlCoLst.Add(BuildPbsFullXmlTree(co));
            }

            TPPbsCostObjects cos = new TPPbsCostObjects();
            cos.CostObject = xmlCoLst.ToArray();
            returnCO.CostObjects = cos;
            return returnCO;

        }

        /// <summary>
        /// Writes each activity with its resources. Each resource's monthly cost and labor series
        /// is joined with ';' using Global.EngCulture, the same culture GetNewPBSTreeResource
        /// parses with. For example, with a '.' decimal separator, months [100, 250.5] become
        /// "100;250.5", and an empty series becomes "".
        /// </summary>
        private void AddActivitiesToTPWbsCostObject(ref TPPbsCostObject tpCO, PBSTreeCO co)
        {

            List<TPPbsActivity> tpActLst = new List<TPPbsActivity>();
            List<PBSTreeAct> acts = co.GetAllActivitiesInOrder();
            foreach (PBSTreeAct curAct in acts)
            {
                TPPbsActivity newTpAct = new TPPbsActivity();
                newTpAct.EstimatedCost = curAct.EstimatedCost;
                newTpAct.EstimatedCostLabor = curAct.EstimatedCostLabor;
                newTpAct.Id = curAct.Id.ToString();
                newTpAct.LaborRequirement = curAct.LaborRequirement;
                newTpAct.Name = curAct.Name;
                newTpAct.DefinitionName = curAct.DefinitionName;
                newTpAct.Order = curAct.Order;
                newTpAct.Resources = new TPPbsResources();
                List<TPPbsResource> actResLst = new List<TPPbsResource>();
                foreach (PBSTreeResource curRes in curAct.myRes)
                {
                    TPPbsResource newRes = new TPPbsResource();
                    newRes.Name = curRes.Name;
                    newRes.DefinitionName = curRes.DefinitionName;
                    newRes.Id = curRes.Id.ToString();
                    newRes.EstimatedCost = Convert.ToDecimal(curRes.EstimatedCost);
                    // Uses the short-date format "d" in Global.EngCulture; the reader parses it
                    // back with that culture and falls back to DateTime.MinValue on failure.
                    newRes.StartDate = curRes.StartDate.ToString("d", Global.EngCulture);

                    StringBuilder sb = new StringBuilder();
                    bool first = true;
                    foreach (double x in curRes.EstimatedCostMonths)
                    {
                        if (first) first = false;
                        else sb.Append(";");
                        sb.Append(x.ToString(Global.EngCulture));
                    }
                    newRes.EstimatedCostMonths = sb.ToString();
                    SetTPPbsResourceType(ref newRes, curRes.Type);

                    // Only labor resources get a labor requirement and a labor month series. Other
                    // types get an empty month string, and their LaborRequirement is not set here.
                    if (newRes.ResourceType == TPPbsResourceType.Labor)
                    {
                        newRes.LaborRequirement = Convert.ToDecimal(curRes.LaborRequirement);
                        sb = new StringBuilder();
                        first = true;
                        foreach (double x in curRes.LaborRequirementMonths)
                        {
                            if (first) first = false;
                            else sb.Append(";");
                            sb.Append(x.ToString(Global.EngCulture));
                        }
                        newRes.LaborRequirementMonths = sb.ToString();
                    }
                    else
                    {
                        newRes.LaborRequirementMonths = String.Empty;
                    }
                    List<TPWbsAssignmentElement> resEleList = new List<TPWbsAssignmentElement>();
                    foreach (KeyValuePair<Guid, PbsTreeWbsAssignmentElement> entry in curRes.AssignmentElements)
                    {
                        PbsTreeWbsAssignmentElement curPbsEle = entry.Value;
                        TPWbsAssignmentElement newTpEle = new TPWbsAssignmentElement();
                        newTpEle.WbsElementId = curPbsEle.WbsElementId.ToString();
                        newTpEle.PercentLabor = (double)curPbsEle.PercentLabor;
                        newTpEle.PercentNonLabor = (double)curPbsEle.PercentNonLabor;
                        // SetTPWbsAssignmentElementType throws for an Undefined type, so one such
                        // assignment aborts the save.
                        SetTPWbsAssignmentElementType(ref newTpEle, curPbsEle.Type);
                        // Hours are written only for activity-instance assignments with hours
                        // specified, and 0 otherwise. The readers treat only Hours > 0 as
                        // specified, so a 0 reads back as unspecified.
                        if (curPbsEle.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance && curPbsEle.HourValueSpecified)
                            newTpEle.Hours = curPbsEle.Hours;
                        else
                            newTpEle.Hours = 0;
                        resEleList.Add(newTpEle);
                    }
                    newRes.AssignmentElementList = new TPWbsAssignmentElementList();
                    newRes.AssignmentElementList.WbsAssignmentElement = resEleList.ToArray();
                    actResLst.Add(newRes);
                }
                newTpAct.Resources.Resource = actResLst.ToArray();
                tpActLst.Add(newTpAct);
            }

            // Add the activities to the CO. They are already in order because of the "GetAllActivitiesInOrder" call above
            tpCO.Activities = new TPPbsActivities();
            tpCO.Activities.Activity = tpActLst.ToArray();
        }

        /// <summary>
        /// Walks the file's cost-object tree and the PBS tree side by side. At a cost object whose
        /// definition name and order match, each activity is found by definition name, and each of
        /// its resources by definition name, before that resource's assignments are replaced.
        /// Activities missing from the PBS are skipped without error.
        /// </summary>
        private void AssignAssignmentsFromXml(TPPbsCostObject inCO, WbsTreeNode wbsNode, PBSTreeBase pbsTB, SortedDictionary<Guid,Guid> wbsIdMap = null)
        {
            // Even when this level does not match, the recursion below still tries to match the
            // children.
            if ((inCO.DefinitionName == pbsTB.GetCO().DefinitionName) && (inCO.Order == pbsTB.GetCO().Order))
            {
                // Operate on activities and resources if this is the right CO
                if ((inCO.Activities.Activity != null) && (inCO.Activities.Activity.Count() > 0))
                {
                    List<TPPbsActivity> acts = new List<TPPbsActivity>(inCO.Activities.Activity);
                    foreach (TPPbsActivity act in acts)
                    {
                        PBSTreeAct pbsAct = pbsTB.GetCO().GetActivityByDefName(act.DefinitionName);
                        if ((act.Resources != null) && (act.Resources.Resource != null) && (act.Resources.Resource.Count() > 0) && pbsAct != null)
                        {
                            List<TPPbsResource> ress = new List<TPPbsResource>(act.Resources.Resource);
                            foreach (TPPbsResource res in ress)
                            {
                                PBSTreeResource pbsRes = pbsAct.GetResourceByDefinitionName(res.DefinitionName);
                                // A resource missing under a matched activity aborts the whole
                                // pass; resources already processed keep their new assignments.
                                if (pbsRes == null) throw new Exception("Assignment in XML made for Resource not found in PBS");
                                CreateAssignmentsFromXml(res, wbsNode, pbsRes, wbsIdMap);
                            }
                        }
                    }
                }

            }
            // Recurse CO's
            if (inCO.CostObjects.CostObject != null && inCO.CostObjects.CostObject.Count() > 0)
            {
                List<PBSTreeBase> pbsKids = pbsTB.GetChildren();
                List<TPPbsCostObject> cos = new List<TPPbsCostObject>(inCO.CostObjects.CostObject);
                foreach (TPPbsCostObject kidCO in cos)
                {
                    // A file child continues only if exactly one PBS child has the same order and
                    // definition name. For example, file child (Order 2, "Pump") pairs with the
                    // one PBS child that is Order 2 and "Pump"; zero or two candidates skip that
                    // whole subtree.
                    IEnumerable<PBSTreeBase> matches = pbsKids.Where(q => (q.GetCO().Order == kidCO.Order) && (q.GetCO().DefinitionName == kidCO.DefinitionName));
                    if (matches.Count() == 1)
                    {
                        PBSTreeBase tb = matches.First();
                        if (tb == null) throw new Exception("Assignments from XML file cannot be made: CostObject not cast properly");
                        AssignAssignmentsFromXml(kidCO, wbsNode, tb, wbsIdMap);
                    }
                }
            }
        }

        /// <summary>
        /// Replaces one resource's assignments with those in the file. The existing set is cleared
        /// even when the file lists none, so an empty list in the file removes all assignments.
        /// </summary>
        private void CreateAssignmentsFromXml(TPPbsResource inRes, WbsTreeNode wbsNode, PBSTreeResource res, SortedDictionary<Guid,Guid> wbsIdMap)
        {
            // always keep track of the latest asssignment spec.  Clear out the existing info before you add the new info
            res.AssignmentElements.Clear();
            if ((inRes.AssignmentElementList != null) && (inRes.AssignmentElementList.WbsAssignmentElement != null) && (inRes.AssignmentElementList.WbsAssignmentElement.Count() > 0))
            {
                List<TPWbsAssignmentElement> newAssignments = new List<TPWbsAssignmentElement>(inRes.AssignmentElementList.WbsAssignmentElement);
                foreach (TPWbsAssignmentElement newEle in newAssignments)
                {
                    PbsTreeWbsAssignmentElement pbsEle = new PbsTreeWbsAssignmentElement();
                    pbsEle.PercentLabor = newEle.PercentLabor;
                    pbsEle.PercentNonLabor = newEle.PercentNonLabor;
                    SetPbsTreeWbsAssignmentElementType(ref pbsEle, newEle.Type);
                    Guid wbsIdGuid = new Guid(newEle.WbsElementId);
                    // With map {A→B}, a file entry for A is stored under B, and its name and order
                    // are looked up for B; an id not in the map is kept unchanged.
                    if (wbsIdMap != null)
                        if (wbsIdMap.Keys.Contains(wbsIdGuid))
                            wbsIdGuid = wbsIdMap[wbsIdGuid];
                    pbsEle.WbsElementId = wbsIdGuid;
                    // Name and order come from the supplied WBS tree, not from the file, so they
                    // reflect that tree's current state.
                    pbsEle.WbsElementName = wbsNode.GetWbsFullNameById(pbsEle.WbsElementId);
                    pbsEle.WbsElementOrder = wbsNode.GetWbsOrder(pbsEle.WbsElementId);

                    // Hours count only for activity-instance assignments with a positive value;
                    // anything else leaves hours unspecified.
                    if (pbsEle.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance && newEle.Hours > 0)
                        pbsEle.SpecifyHours(newEle.Hours);
                    res.AssignmentElements.Add(pbsEle.WbsElementId, pbsEle);
                }
            }
        }

        private void SetPbsTreeWbsAssignmentElementType(ref PbsTreeWbsAssignmentElement e, TPWbsAssignmentType inType)
        {
            // The four file types map one-to-one; any other value becomes Undefined instead of
            // throwing.
            switch (inType)
            {
                case TPWbsAssignmentType.CostObject:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject;
                    break;
                case TPWbsAssignmentType.Global:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global;
                    break;
                case TPWbsAssignmentType.ActivityInstance:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance;
                    break;
                case TPWbsAssignmentType.ResourceInstance:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance;
                    break;
                default:
                    e.Type = PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Undefined;
                    break;
            }
        }

        /// <summary>
        /// Builds one cost object, without children, from its file element. InternalName is set to
        /// DefinitionName. EstimatedCostLabor, LRAssigned and isParent are not stored in the file
        /// and start at 0 or false. Each input's and metric's Name also serves as its definition
        /// and internal name.
        /// </summary>
        private PBSTreeCO GetNewPBSTreeCO(TPPbsCostObject tpCO, WbsTreeNode wbsNode, LifeCylcleList lcList)
        {

            PBSTreeCO newCO = new PBSTreeCO(null);
            newCO.Id = new Guid(tpCO.TPId);
            newCO.UniqueId = new Guid(tpCO.UniqueId);
            newCO.Name = tpCO.Name;
            newCO.Order = tpCO.Order;
            newCO.Indent = tpCO.Indent;
            newCO.DefinitionName = tpCO.DefinitionName;
            newCO.InternalName = tpCO.DefinitionName;
            newCO.EstimatedCost = tpCO.EstimatedCost;
            newCO.EstimatedCostLabor = 0;
            newCO.LaborRequirement = tpCO.LaborRequirement;
            newCO.LRAssigned = 0;
            newCO.Note = tpCO.Note;
            newCO.isParent = false;

            List<PBSTreeInput> outIns = new List<PBSTreeInput>();
            if (tpCO.Inputs != null && tpCO.Inputs.Input != null && tpCO.Inputs.Input.Count() > 0)
            {
                foreach (TPPbsInput curIn in tpCO.Inputs.Input)
                {
                    PBSTreeInput newIn = new PBSTreeInput();
                    newIn.Name = curIn.Name;
                    newIn.DefinitionName = curIn.Name;
                    newIn.InternalName = curIn.Name;
                    newIn.Id = new Guid(curIn.Id);
                    newIn.Unit = curIn.Unit;
                    newIn.Value = curIn.Value;
                    newIn.Note = curIn.Note;
                    newIn.IsCurrencyType = curIn.IsCurrencyType;
                    newIn.IsHoursType = curIn.IsHoursType;
                    // lcList is only dereferenced when there is at least one input or metric; it
                    // is keyed by the cost object's internal name and the input's internal name.
                    newIn.IsLifeCycle = lcList.IsInputLifeCycle(newCO.InternalName, newIn.InternalName);
                    outIns.Add(newIn);
                }
            }
            newCO.SetInputsList(outIns);

            List<PBSTreeMetric> outMets = new List<PBSTreeMetric>();
            if (tpCO.Metrics != null && tpCO.Metrics.Metric != null && tpCO.Metrics.Metric.Count() > 0)
            {
                foreach (TPPbsMetric curMet in tpCO.Metrics.Metric)
                {
                    PBSTreeMetric newMet = new PBSTreeMetric();
                    newMet.Id = new Guid(curMet.Id);
                    newMet.Name = curMet.Name;
                    newMet.DefinitionName = curMet.Name;
                    newMet.InternalName = curMet.Name;
                    newMet.Unit = curMet.Unit;
                    newMet.Value = curMet.Value;
                    newMet.IsCurrencyType = curMet.IsCurrencyType;
                    newMet.IsHoursType = curMet.IsHoursType;
                    newMet.IsLifeCycle = lcList.IsMetricLifeCycle(newCO.InternalName, newMet.InternalName);
                    outMets.Add(newMet);
                }
            }
            newCO.SetMetrics(outMets);

            // Now, we have activities
            List<Guid> actOrd = new List<Guid>();
            // Activities are stored twice: keyed by Id in the dictionary, and in file order in
            // actOrd. This keeps file order even though the dictionary sorts by Guid. Two
            // activities with the same Id in one cost object make SortedDictionary.Add throw
            // ArgumentException.
            SortedDictionary<Guid, PBSTreeAct> actsList = new SortedDictionary<Guid, PBSTreeAct>();
            if (tpCO.Activities != null && tpCO.Activities.Activity != null && tpCO.Activities.Activity.Count() > 0)
            {
                foreach (TPPbsActivity tpAct in tpCO.Activities.Activity)
                {
                    // The parent id given to each activity is the cost object's Id read from TPId.
                    PBSTreeAct newTpAct = GetNewPBSTreeAct(tpAct, newCO.Id, wbsNode);
                    actOrd.Add(newTpAct.Id);
                    actsList.Add(newTpAct.Id, newTpAct);
                }
            }
            newCO.SetActList(actsList);
            newCO.SetActOrder(actOrd);

            return newCO;
        }

        // Translates TPPbsActivity into a PBSTreeAct
        private PBSTreeAct GetNewPBSTreeAct(TPPbsActivity xmlAct, Guid parentId, WbsTreeNode wbsNode)
        {
            // Translates one activity and its resources; every resource's assignment names are
            // resolved against wbsNode.
            PBSTreeAct newAct = new PBSTreeAct(myStringMapper, null);
            newAct.Id = new Guid(xmlAct.Id);
            newAct.Name = xmlAct.Name;
            newAct.DefinitionName = xmlAct.DefinitionName;
            newAct.InternalName = xmlAct.DefinitionName;
            newAct.Order = xmlAct.Order;
            newAct.ParentId = parentId;
            newAct.EstimatedCost = xmlAct.EstimatedCost;
            newAct.EstimatedCostLabor = xmlAct.EstimatedCostLabor;
            newAct.LaborRequirement = xmlAct.LaborRequirement;



            // Right here we create resources
            List<PBSTreeResource> actResList = new List<PBSTreeResource>();
            if (xmlAct.Resources != null && xmlAct.Resources.Resource != null && xmlAct.Resources.Resource.Count() > 0)
            {
                List<TPPbsResource> ress = new List<TPPbsResource>(xmlAct.Resources.Resource);
                foreach (TPPbsResource tpRes in ress)
                {
                    actResList.Add(GetNewPBSTreeResource(tpRes, wbsNode));
                }
            }
            newAct.myRes = actResList;

            return newAct;
        }

        /// <summary>
        /// Parses one resource. An unparsable start date becomes DateTime.MinValue, and every month
        /// piece that fails to parse becomes 0, so bad data never aborts the load here.
        /// </summary>
        private PBSTreeResource GetNewPBSTreeResource(TPPbsResource xmlRes, WbsTreeNode wbsNode)
        {
            PBSTreeResource newRes = new PBSTreeResource(null);
            newRes.Name = xmlRes.Name;
            newRes.DefinitionName = xmlRes.DefinitionName;
            newRes.InternalName = xmlRes.DefinitionName;
            newRes.Id = new Guid(xmlRes.Id);
            SetPBSTreeResourceType(ref newRes, xmlRes.ResourceType);
            newRes.EstimatedCost = Convert.ToDouble(xmlRes.EstimatedCost);

            DateTime stDate = DateTime.MinValue;
            if (!DateTime.TryParse(xmlRes.StartDate, Global.EngCulture, Global.DateStyle, out stDate))
                stDate = DateTime.MinValue;
            newRes.StartDate = stDate;

            // Splitting on ';' always yields at least one piece. For example, "100;;x" gives [100,
            // 0, 0], and "" gives a single piece and therefore one 0 entry.
            List<string> splits = xmlRes.EstimatedCostMonths.Split(';').ToList<string>();

            foreach (string x in splits)
            {
                double d = 0;
                if (!Double.TryParse(x, Global.NumStyle, Global.EngCulture, out d))
                    d = 0;
                // Values are appended to the resource's own month lists, as created by its
                // constructor.
                newRes.EstimatedCostMonths.Add(d);
            }

            splits = xmlRes.LaborRequirementMonths.Split(';').ToList<string>();
            foreach (string x in splits)
            {
                double d = 0;
                if (!Double.TryParse(x, Global.NumStyle, Global.EngCulture, out d))
                    d = 0;
                newRes.LaborRequirementMonths.Add(d);
            }
            // As on save, the labor requirement is read only for labor resources; months are read
            // for every type.
            if (newRes.Type == PBSTreeResource.PBSTreeResourceType.Labor)
                newRes.LaborRequirement = Convert.ToDouble(xmlRes.LaborRequirement);

            SortedDictionary<Guid, PbsTreeWbsAssignmentElement> outWb = new SortedDictionary<Guid, PbsTreeWbsAssignmentElement>();
            // Same conversion as CreateAssignmentsFromXml, but without id remapping or clearing,
            // since the resource is new.
            if (xmlRes.AssignmentElementList != null && xmlRes.AssignmentElementList.WbsAssignmentElement != null && xmlRes.AssignmentElementList.WbsAssignmentElement.Count() > 0)
            {
                List<TPWbsAssignmentElement> wbLst = new List<TPWbsAssignmentElement>(xmlRes.AssignmentElementList.WbsAssignmentElement);
                foreach (TPWbsAssignmentElement wb in wbLst)
                {
                    PbsTreeWbsAssignmentElement newWb = new PbsTreeWbsAssignmentElement();
                    newWb.PercentLabor = wb.PercentLabor;
                    newWb.PercentNonLabor = wb.PercentNonLabor;
                    SetPbsTreeWbsAssignmentElementType(ref newWb, wb.Type);
                    newWb.WbsElementId = new Guid(wb.WbsElementId);
                    newWb.WbsElementName = wbsNode.GetWbsFullNameById(newWb.WbsElementId);
                    newWb.WbsElementOrder = wbsNode.GetWbsOrder(newWb.WbsElementId);
                    if (newWb.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance && wb.Hours > 0)
                        newWb.SpecifyHours(wb.Hours);
                    newRes.AssignmentElements.Add(newWb.WbsElementId, newWb);
                }
            }

            return newRes;

        }

        /// <summary>
        /// Any file value other than the three named types, including Unknown, becomes Undefined.
        /// </summary>
        private void SetPBSTreeResourceType(ref PBSTreeResource r, TPPbsResourceType rt)
        {
            switch (rt)
            {
                case TPPbsResourceType.OtherCost:
                    r.Type = PBSTreeResource.PBSTreeResourceType.OtherCost;
                    break;
                case TPPbsResourceType.Labor:
                    r.Type = PBSTreeResource.PBSTreeResourceType.Labor;
                    break;
                case TPPbsResourceType.Material:
                    r.Type = PBSTreeResource.PBSTreeResourceType.Material;
                    break;
                default:
                    r.Type = PBSTreeResource.PBSTreeResourceType.Undefined;
                    break;
            }
        }
        /// <summary>
        /// Unlike the reverse mapping, an unmatched type throws, which stops a save that reaches
        /// it.
        /// </summary>
        private void SetTPWbsAssignmentElementType(ref TPWbsAssignmentElement ele, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type)
        {
            switch (type)
            {
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.CostObject:
                    ele.Type = TPWbsAssignmentType.CostObject;
                    break;
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global:
                    ele.Type = TPWbsAssignmentType.Global;
                    break;
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance:
                    ele.Type = TPWbsAssignmentType.ActivityInstance;
                    break;
                case PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance:
                    ele.Type = TPWbsAssignmentType.ResourceInstance;
                    break;
                default:
                    throw new Exception("Wbs Assignment Type not set");
            }
        }

        /// <summary>
        /// Undefined and any other value become Unknown, which SetPBSTreeResourceType turns back
        /// into Undefined.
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
                    r.ResourceType = TPPbsResourceType.Unknown;
                    break;
            }
        }

        /// <summary>
        /// Writes a minimal map file. The project name is the file name without its extension, the
        /// id is a fresh Guid, and the launch type is PassInTPWBSandPBS. No WBS or cost-object
        /// sections are set. StreamWriter(path, false) overwrites the file and writes UTF-8 without
        /// a byte-order mark.
        /// </summary>
        public void CreateAndSavetpMapFileforBelroTix(string fullPath)
        {
            TPWbs tpwbs = new TPWbs();
            tpwbs.Name = Path.GetFileNameWithoutExtension(fullPath);
            tpwbs.Id = Guid.NewGuid().ToString();
            tpwbs.TargetPath = string.Empty;
            tpwbs.Command = string.Empty;
            tpwbs.LaunchType = TPWbsLaunchType.PassInTPWBSandPBS;
            tpwbs.CurrencySymbol = string.Empty;
            XmlSerializer writer = new XmlSerializer(tpwbs.GetType());
            using (StreamWriter sw = new StreamWriter(fullPath, false))
            {
                writer.Serialize(sw, tpwbs);
                sw.Flush();
                sw.Close();
            }
        }

        /// <summary>
        /// Writes a launch map file named "Launch" with a fresh id, the given target path, the
        /// launch type mapped from lauchMode, and empty assignment and cost-object containers.
        /// </summary>
        public void CreateLaunchingTPMapFile(LaunchInfo.LaunchMode lauchMode, string tempTPMapFile, string targetPath)
        {
            TPWbs tpwbs = new TPWbs();
            tpwbs.Name = "Launch";
            tpwbs.Id = Guid.NewGuid().ToString();
            tpwbs.Command = string.Empty;
            tpwbs.LaunchType = GetTPWbsLaunchTypeFromLaunchInfo(lauchMode);
            tpwbs.TargetPath = targetPath;
            tpwbs.CurrencySymbol = string.Empty;
            tpwbs.WbsAssignments = new TPWbsAssignments();
            tpwbs.PBSCostObjects = new TPPbsCostObjects();

            XmlSerializer writer = new XmlSerializer(tpwbs.GetType());
            using (StreamWriter sw = new StreamWriter(tempTPMapFile, false))
            {
                writer.Serialize(sw, tpwbs);
                sw.Flush();
                sw.Close();
            }
        }

        private TPWbsLaunchType GetTPWbsLaunchTypeFromLaunchInfo(LaunchInfo.LaunchMode mode)
        {
            TPWbsLaunchType returnType = TPWbsLaunchType.None;
            // Any launch mode not listed here becomes None.
            switch (mode)
            {
                case LaunchInfo.LaunchMode.Extract:
                    returnType = TPWbsLaunchType.Extract;
                    break;

                case LaunchInfo.LaunchMode.PassInTPWBSandPBS:
                    returnType = TPWbsLaunchType.PassInTPWBSandPBS;
                    break;

                case LaunchInfo.LaunchMode.PassOutTPWBS:
                    returnType = TPWbsLaunchType.PassOutTPWBS;
                    break;

                case LaunchInfo.LaunchMode.PassOutTPWBSandPBS:
                    returnType = TPWbsLaunchType.PassOutTPWBSandPBS;
                    break;

                case LaunchInfo.LaunchMode.PassOutTPWBSandPBSandPerformOutput:
                    returnType = TPWbsLaunchType.PassOutTPWBSandPBSandPerformOutput;
                    break;

                default:
                    returnType = TPWbsLaunchType.None;
                    break;
            }
            return returnType;
        }

        // This method returns a text string representing an XML file with a blank WBS and PBS Cost Object
        public string GetEmptyPbsWbsXml(string projName)
        {
            // The result is document text, not a path. The load methods open their argument with
            // XmlReader.Create, so the text must be written to a file before they can read it.
            TPWbs curWbs = new TPWbs();
            curWbs.Name = projName;
            curWbs.Id = Guid.Empty.ToString();
            curWbs.CurrencySymbol = String.Empty;
            curWbs.TargetPath = String.Empty;
            curWbs.Command = string.Empty;
            curWbs.LaunchType = TPWbsLaunchType.None;

            curWbs.WbsMasterList = new TPWbsMasterList();
            curWbs.WbsMasterList.WbsElement = new TPWbsElement[0];

            curWbs.PBSCostObjects = new TPPbsCostObjects();
            curWbs.PBSCostObjects.CostObject = new TPPbsCostObject[0];

            XmlSerializer writer = new XmlSerializer(curWbs.GetType());


            // A StringWriter reports UTF-16 as its encoding, so the serialized declaration names
            // utf-16.
            StringWriter sw = new StringWriter();
            writer.Serialize(sw, curWbs);
            sw.Flush();
            String outStr = sw.ToString();
            sw.Close();

            return outStr;
            

        }


        /// <summary>
        /// Matches SaveFullXmlToFile except for the Command field. With launch info, Command joins
        /// the external product's name, executable path, extension and default name with "~!~". For
        /// example, "Viewer", "v.exe", ".v" and "out" give "Viewer~!~v.exe~!~.v~!~out".
        /// </summary>
        public void CreateTPMapforBelroTixExport(string projName, Guid projId, string currencySymbol, WbsTreeNode wbsNode, PBSTreeNode pbsNode, List<List<string>> resultData, LaunchInfo li, string fileName)
        {
           TPWbs curWbs = new TPWbs();
            curWbs.Name = projName;
            curWbs.Id = projId.ToString();
            curWbs.CurrencySymbol = currencySymbol;
            // We're passing in a null Launch Info, indicating that we export to BelroTix, without launching
            if (li != null)
            {
                StringBuilder sb = new StringBuilder();
                sb.Append(li.CurExternalProduct.Name);
                sb.Append("~!~");
                sb.Append(li.CurExternalProduct.ExePath);
                sb.Append("~!~");
                sb.Append(li.CurExternalProduct.Extension);
                sb.Append("~!~");
                sb.Append(li.CurExternalProduct.DefaultName);
                curWbs.TargetPath = li.TargetFile;
                curWbs.Command = sb.ToString();
                curWbs.LaunchType = GetTPWbsLaunchTypeFromLaunchInfo(li.curLaunchMode);
            }
            else
            {
                // Without launch info the four fields are "ExportToBelroTix" followed by three
                // "x" placeholders, so a reader splitting on "~!~" always finds four parts.
                StringBuilder sb = new StringBuilder();
                sb.Append("ExportToBelroTix");
                sb.Append("~!~");
                sb.Append("x");
                sb.Append("~!~");
                sb.Append("x");
                sb.Append("~!~");
                sb.Append("x");
                curWbs.TargetPath = string.Empty;
                curWbs.Command = sb.ToString();
                curWbs.LaunchType = TPWbsLaunchType.None;
            }
            // From here on, the WBS and PBS sections are built exactly as in SaveFullXmlToFile, so
            // both methods produce the same tree layout.
            curWbs.WbsMasterList = new TPWbsMasterList();
            if (wbsNode != null)
            {
                TPWbsElement topWbsElement = BuildWbsXmlTree(wbsNode, resultData);
                curWbs.WbsMasterList = new TPWbsMasterList();
                curWbs.WbsMasterList.WbsElement = new TPWbsElement[] { topWbsElement };
            }
            else
            {
                curWbs.WbsMasterList.WbsElement = new TPWbsElement[0];
            }
            curWbs.PBSCostObjects = new TPPbsCostObjects();
            if (pbsNode != null)
            {
                TPPbsCostObject topCO = BuildPbsFullXmlTree(pbsNode);
                curWbs.PBSCostObjects = new TPPbsCostObjects();
                curWbs.PBSCostObjects.CostObject = new TPPbsCostObject[] { topCO };
            }
            else
            {
                curWbs.PBSCostObjects.CostObject = new TPPbsCostObject[0];
            }

            XmlSerializer writer = new XmlSerializer(curWbs.GetType());
            // The file is overwritten and starts with a UTF-8 byte-order mark.
            StreamWriter sw = new StreamWriter(fileName, false, Encoding.UTF8);
            writer.Serialize(sw, curWbs);
            sw.Flush();
            sw.Close();

        }

        /// <summary>
        /// Streams the file without schema validation. It takes the first element named "Name" and
        /// the first named "Id" in document order, at any depth, so it depends on the root's own
        /// fields appearing before nested ones. The loop ends when both are found or the document
        /// ends; whatever was not found keeps its initial value.
        /// </summary>
        public void GetProjectNameandId(out string projName, out Guid projId, string xml)
        {
            using (XmlReader reader = XmlReader.Create(xml))
            {
                projName = String.Empty;
                projId = Guid.Empty;

                bool nameFound = false;
                bool idFound = false;

                while (reader.Read() && !(nameFound && idFound))
                {
                    if (reader.NodeType == XmlNodeType.Element && reader.Name == "Name" && !nameFound)
                    {
                        // For a simple element such as <Name>Proj</Name>, the next node is its
                        // text, whose Value is "Proj".
                        reader.Read();  // Read to the value
                        projName = reader.Value;
                        nameFound = true;
                    }
                    // This check is not in an else branch. After the Name branch the reader sits
                    // on a text node, so this check cannot match that same node.
                    if (reader.NodeType == XmlNodeType.Element && reader.Name == "Id" && !idFound)
                    {
                        reader.Read();  // Read to the value
                        // new Guid throws FormatException when the Id text is not GUID text.
                        projId = new Guid(reader.Value);
                        idFound = true;
                    }
                }
                reader.Close();
            }
        }
    }
}
