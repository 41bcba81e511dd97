/*
 * Moves cost objects between the application and the Windows Forms clipboard. CopyMainDataGridRow
 * writes the selected cost object and the project's attribute definitions as XML, puts a length
 * header in front, encodes the result as UTF-16 and stores it under a private clipboard format,
 * next to a Unicode-text copy of the grid selection. Paste reads that format back and strips the
 * header. It rebuilds the cost objects into the project's temp containers, builds a validation
 * DataTable from them and hands the table to the import engine. Copy only forwards Ctrl+C to the
 * grid last highlighted on the active workspace page.
 */
using Krypton.Navigator;
using Krypton.Toolkit;
using Krypton.Workspace;
using System;
using System.Data;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using System.Text;
using System.Linq;

namespace EvroRix
{
    /// <summary>
    /// The copy members are static and work on the selected grid row. Paste and its helpers are
    /// instance methods that fill the temp containers of ApplicationSpace.Workspace.Project, so a
    /// paste needs an instance.
    /// </summary>
    public class ClipboardEngine
    {
        /// <summary>
        /// Name of the private clipboard format. CopyMainDataGridRow stores its header-plus-XML
        /// stream under this name and Paste checks for it, so both must use this same string. Other
        /// programs see only the Unicode text copy.
        /// </summary>
        private static string m_clipboardFormat = @"{51DA81C3-EC6A-4840-B6C9-9DC7A769815F}";

        /// <summary>
        /// Wraps s as escaped XML text in a new MemoryStream, so "a&lt;b" is stored as a&amp;lt;b,
        /// and returns null for null input. The XmlWriter is disposed without closing the stream,
        /// because CloseOutput is false by default. The stream stays open with its position at the
        /// end, so a reader must seek to 0 first.
        /// </summary>
        public static MemoryStream GenerateMemoryStreamFromString(string s)
        {
            if (s == null) return null;

            MemoryStream stream = new MemoryStream();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            // Fragment conformance lets a bare text node be written without a root element or an
            // XML declaration; the Document level would reject top-level text.
            settings.ConformanceLevel = ConformanceLevel.Fragment;
            using (XmlWriter writer = XmlWriter.Create(stream, settings))
                writer.WriteString(s);
            return stream;
        }

        /// <summary>
        /// Copies the cost object selected in the main grid, with or without its child cost
        /// objects, to the clipboard in two forms. One is the private format that Paste reads back;
        /// the other is Unicode text of the grid's current selection, for other applications.
        /// </summary>
        public static void CopyMainDataGridRow(bool withChildren)
        {
            // Nothing is copied, and the clipboard is left as it was, unless the selected row's id
            // is a key of CostObjects and is also found in the id tree under its first root node.
            Guid selectedRowId = ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedRowId;
            if (!ApplicationSpace.Workspace.Project.CostObjects.Contains(selectedRowId)) return;
            if (ApplicationSpace.Workspace.Project.GetTreeNode(ApplicationSpace.Workspace.Project.CostObjectIdTree.Nodes[0], selectedRowId.ToString()) == null) return;

            String xmlStr = "";
            // UTF-8 without a byte order mark, so no U+FEFF character ends up in xmlStr ahead of
            // the XML declaration and Length counts only XML characters.
            Encoding enc = new UTF8Encoding(false);
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            settings.Encoding = enc;
            using (MemoryStream ms = new MemoryStream())
            {
                using (XmlWriter writer = XmlWriter.Create(ms, settings))
                {
                    // The root is CostObjects, holding the AttributeDefinitions and then the
                    // selected cost object. Paste looks for exactly this root and reads its
                    // AttributeDefinitions and CostObject children. WriteStartDocument(true) adds
                    // a standalone="yes" declaration.
                    writer.WriteStartDocument(true);
                    writer.WriteStartElement("CostObjects");
                    ApplicationSpace.Workspace.Project.AttributeDefinitions.ToXML(writer);
                    ((CostObject)ApplicationSpace.Workspace.Project.CostObjects[selectedRowId]).ToXML(writer, withChildren);
                    writer.WriteEndElement();
                    writer.WriteEndDocument();
                }
                // The bytes are decoded back to a string so that the header below can count
                // characters and the content can be re-encoded as UTF-16.
                xmlStr = System.Text.Encoding.UTF8.GetString(ms.ToArray());
            }

            // Builds a length header. Under 255 characters the header is the marker 0xFF 0xFE 0xFF
            // and one byte holding the length, so 200 characters gives 0xFF 0xFE 0xFF 0xC8 and the
            // header stays an even number of bytes. Longer strings get a marker followed by a
            // 2-byte or 4-byte little-endian length. The length counts characters, not bytes.
            List<byte> bytes = new List<byte>();
            if (xmlStr.Length < 255)
            {
                bytes.Add(0xFF);
                bytes.Add(0xFE);
                bytes.Add(0xFF);
                bytes.Add((byte)xmlStr.Length);
            }
            else if (xmlStr.Length < 65534)
            {
                // For 255 to 65533 characters: with 1000 characters, on a little-endian machine,
                // the header is 0xFF 0xFE 0xFF 0xFF 0xE8 0x03. That is six bytes, still an even
                // count.
                bytes.Add(0xFF);
                bytes.Add(0xFE);
                bytes.Add(0xFF);
                bytes.Add(0xFF);
                bytes.AddRange(BitConverter.GetBytes((ushort)xmlStr.Length));
            }
            else if ((uint)xmlStr.Length < uint.MaxValue)
            {
                // From 65534 characters on: with 70000 characters the header is 0xFF 0xFE 0xFF
                // 0xFF 0xFF 0xFF 0x70 0x11 0x01 0x00, ten bytes in all.
                bytes.Add(0xFF);
                bytes.Add(0xFE);
                bytes.Add(0xFF);
                bytes.Add(0xFF);
                bytes.Add(0xFF);
                bytes.Add(0xFF);
                bytes.AddRange(BitConverter.GetBytes((uint)xmlStr.Length));
            }
            else
            {
                ApplicationSpace.EvroRixMessageBox.Show("The object is too large to copy!");
            }

            // UTF-16 little-endian, the same encoding Paste decodes the whole stream with. Because
            // each header above has an even byte count, the XML starts on a character boundary
            // once decoded.
            byte[] contentBytes = System.Text.Encoding.Unicode.GetBytes(xmlStr);
            bytes.AddRange(contentBytes);

            // A MemoryStream over the finished byte array. Paste expects to get a MemoryStream
            // back for this format and calls ToArray on it.
            Stream stream = new MemoryStream(bytes.ToArray());

            DataObject dataObject = new System.Windows.Forms.DataObject();
            dataObject.SetData(m_clipboardFormat, stream); // store the Cost Object info in the file format

            // store the spreadsheet info in text format
            dataObject.SetData(DataFormats.UnicodeText, ApplicationSpace.MainDataGridUserControl.GetDataGridView().GetClipboardContent().GetText(TextDataFormat.UnicodeText));
            // SetDataObject without the copy flag, so under Windows Forms rules the data is not
            // kept on the clipboard after the application exits.
            Clipboard.SetDataObject(dataObject);
        }

        /// <summary>
        /// Handles Ctrl+C for whichever workspace page is active. The page's UniqueName is the key
        /// into the dictionary of last highlighted grids, and the grid found there is passed to
        /// GlobalDefinitions.CtrlCPressed. With no active page, or no grid recorded for it, nothing
        /// happens.
        /// </summary>
        public static void Copy()
        {
            var page = ((KryptonWorkspace)(ApplicationSpace.MainForm.GetKryptonDockableWorkspace())).ActivePage;
            if (page == null) return;
            string uniqueName = page.UniqueName;
            if (ApplicationSpace.Workspace.LastHighlightedDGVInControlsDict.ContainsKey(uniqueName))
            {
                GlobalDefinitions.CtrlCPressed(ApplicationSpace.Workspace.LastHighlightedDGVInControlsDict[uniqueName]);
            }
        }

        /// <summary>
        /// Rebuilds pasted cost objects from the private clipboard format and imports them, in a
        /// fixed order. First the temp containers are cleared. Attribute definitions are loaded
        /// before cost objects, so the validation table can resolve attribute names. Then the id
        /// tree and TempCostObjects are filled, and only after that is the validation table built
        /// and Import called. Any exception on the way, such as malformed XML, a null clipboard
        /// object or data that is not a MemoryStream, is shown in a message box and ends the paste.
        /// </summary>
        public void Paste()
        {
            try
            {
                IDataObject dataObject = Clipboard.GetDataObject();
                string otherString = "";

                if (dataObject.GetDataPresent(m_clipboardFormat)) 
                {
                    MemoryStream memoryStream = (MemoryStream)(dataObject.GetData(m_clipboardFormat));
                    // The whole stream, header included, is decoded as UTF-16, so the header bytes
                    // become a few meaningless characters ahead of the XML.
                    otherString = System.Text.Encoding.Unicode.GetString(memoryStream.ToArray());
                    
                    // remove customized header
                    int xmlIndex = otherString.IndexOf("<");
                    // Everything before the first "<" is treated as header and dropped. An index
                    // of 0 means there is no header. With no "<" at all, the string is passed on
                    // unchanged, LoadXml throws and the catch reports it.
                    if(xmlIndex > 0)
                    {
                        otherString = otherString.Substring(xmlIndex);
                    }                    
                }
                else
                {
                    ApplicationSpace.EvroRixMessageBox.Show("Nothing to Retrieve!!!");
                    return;
                }

                // Runs before any temp container is filled below; the later steps add to
                // TempAttributeDefinitions, TempCostObjectIdTree, TempCostObjects and
                // TempNormalizeDict.
                ApplicationSpace.Workspace.Project.ClearTempContainers();

                XmlDocument document = new XmlDocument();
                document.LoadXml(otherString);

                // get AttributeDefinitions in the <Project> node

                XmlNode projectNode = document.SelectSingleNode("Projects/Project");
                // Besides the CostObjects root written by CopyMainDataGridRow, a Projects/Project
                // layout is accepted. Its project-level AttributeDefinitions are loaded first, and
                // the ones inside CostObjects are loaded into the same TempAttributeDefinitions
                // after them.
                if (projectNode != null)
                {
                    XmlNode errorOuterNode1 = projectNode.SelectSingleNode("AttributeDefinitions");
                    ApplicationSpace.Workspace.Project.TempAttributeDefinitions.FromXML(errorOuterNode1);
                }

                // get AttributeDefinitions in the <CostObjects> node

                XmlNode costObjectsNode = document.SelectSingleNode("CostObjects");
                // Cost objects are looked for at the root first, then under Projects/Project. If
                // neither exists, the paste ends silently with nothing imported, although
                // attribute definitions may already be loaded.
                if (costObjectsNode == null)
                {
                    costObjectsNode = document.SelectSingleNode("Projects/Project/CostObjects");
                    if (costObjectsNode == null) return;
                }

                XmlNode errorOuterNode2 = costObjectsNode.SelectSingleNode("AttributeDefinitions");
                ApplicationSpace.Workspace.Project.TempAttributeDefinitions.FromXML(errorOuterNode2);

                // Pasted cost objects hang under Nodes[0] of the temp tree, so a root is created
                // when the tree is empty. Its text is a fresh GUID, which no cost object id
                // shares. A tree that is not empty keeps its existing root.
                if (ApplicationSpace.Workspace.Project.TempCostObjectIdTree.Nodes.Count == 0)
                {
                    var tempNode = new TreeNode();
                    tempNode.Text = Guid.NewGuid().ToString();
                    ApplicationSpace.Workspace.Project.TempCostObjectIdTree.Nodes.Add(tempNode);
                }

                HandleCostObjects(costObjectsNode, ApplicationSpace.Workspace.Project.TempCostObjectIdTree.Nodes[0]);

                ApplicationSpace.Workspace.Project.UpdateLowerCaseLongNameToUNCInTempContainers();

                // Building the table also fills TempNormalizeDict; both are in place before Import
                // is called.
                DataTable dataTableForValidation = GenerateDataTableForValidation();
                ApplicationSpace.Workspace.ImportOptions.DataTable = dataTableForValidation;

                ApplicationSpace.ImportEngine.Import();
            }
            catch (Exception exception)
            {
                ApplicationSpace.EvroRixMessageBox.Show(exception.Message);
            }
        }

        /// <summary>
        /// Walks each direct CostObject child of a CostObjects element. Together with
        /// HandleCostObject this forms a depth-first mutual recursion that mirrors the XML nesting
        /// in the temp id tree: A containing B containing C gives root, then A, then B, then C.
        /// </summary>
        private void HandleCostObjects(XmlNode costObjectsNode, TreeNode parentTreeNode)
        {
            var costTrees = costObjectsNode.SelectNodes("CostObject");
            foreach (XmlNode node in costTrees)
            {
                HandleCostObject(node, parentTreeNode);
            }
        }

        /// <summary>
        /// Parses one cost object, adds a tree node whose text is its Id under parentTreeNode, and
        /// registers it in TempCostObjects keyed by Id. Only the first nested CostObjects element
        /// is followed for children; a cost object without one is a leaf.
        /// </summary>
        private void HandleCostObject(XmlNode costObjectNode, TreeNode parentTreeNode)
        {
            CostObject costObject = new CostObject();
            costObject.FromXML(costObjectNode);

            var node = new TreeNode();
            node.Text = costObject.Id.ToString();
            parentTreeNode.Nodes.Add(node);

            ApplicationSpace.Workspace.Project.TempCostObjects.Add(costObject.Id, costObject);

            var n = costObjectNode.SelectSingleNode("CostObjects");

            if (n == null) return;

            HandleCostObjects(n, node);
        }

        /// <summary>
        /// Builds a column header. The name is first adjusted for conflicts for its kind, then
        /// AddUNCInfoToAdjustedColumnName updates it in place, through the ref parameter, with the
        /// data type, units, country and base year.
        /// </summary>
        string GetAdjustedColumnNameWithUnits(string name, string dataType, string units, string countryId, DateTime eby, GlobalDefinitions.Kind kind)
        {
            string adjustedColumnName = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(name, kind);
            ApplicationSpace.Workspace.AddUNCInfoToAdjustedColumnName(ref adjustedColumnName, dataType, units, countryId, eby, kind);
            return adjustedColumnName;
        }

        /// <summary>
        /// Keeps one DataTable column per distinct item name and maps each name to its column's
        /// ordinal for the fill pass. The key is the lowercased conflict-adjusted name without unit
        /// information, while the column header includes that information. So the first item met
        /// for a name fixes the header: two inputs whose adjusted names differ only in case, one in
        /// m and one in ft, share one column carrying the units of whichever came first.
        /// </summary>
        void UpdateLongNameLowerCaseToColumnIndexDict(DataTable dt, Dictionary<string, int> longNameLowerCaseToColumnIndexDict, string name, string dataType, string units, string countryIdString, DateTime eby, GlobalDefinitions.Kind coProperty)
        {
            string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(name, coProperty).ToLower();
            if (!longNameLowerCaseToColumnIndexDict.ContainsKey(nameLowerCase))
            {
                string adjustedLongName = GetAdjustedColumnNameWithUnits(name, dataType, units, countryIdString, eby, coProperty);
                DataColumn dataColumn = dt.Columns.Add(adjustedLongName, typeof(string));
                longNameLowerCaseToColumnIndexDict.Add(nameLowerCase, dataColumn.Ordinal);
            }
        }

        /// <summary>
        /// Records how one input value of one cost object is expressed: data type, unit, total
        /// value, country code and base year, with the full unit built by ContructFullUnit. The
        /// entry goes into TempNormalizeDict under the lowercased conflict-adjusted input name and
        /// then the cost object's Id. A second value for the same name and cost object is skipped,
        /// so the first one is kept.
        /// </summary>
        private void UpdateInputInProjectNormalizeContainer(string columnName, CostObject co, CostObjectInput input)
        {
            string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(input.Name, GlobalDefinitions.Kind.Input);
            UnitConversion uc = new UnitConversion();
            uc.ValueTypeShortName = input.DataType;
            uc.Unit = input.Units;
            uc.Value = input.UserValue.Total;
            // Country holds a numeric id as text. An empty string leaves CountryCode unset, and so
            // does an id with no matching country. A non-numeric value makes Convert.ToInt32
            // throw.
            if (input.Country != "")
            {
                Country country = ApplicationSpace.Workspace.Countries.GetCountry(Convert.ToInt32(input.Country));
                if (country != null)
                {
                    uc.CountryCode = country.CountryCode;
                }
            }
            uc.EconomicBaseYear = input.EconomicBaseYear;
            uc.Kind = GlobalDefinitions.Kind.Input;
            ApplicationSpace.ParseColumnHeaderEngine.ContructFullUnit(uc); // update the Full Unit

            // Two-level map from name to a map of cost object Id to conversion. A new name gets
            // its own inner dictionary; an Id already present under a known name is left as it
            // was.
            if (ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(nameLowerCase.ToLower()))
            {
                if (!ApplicationSpace.Workspace.Project.TempNormalizeDict[nameLowerCase.ToLower()].ContainsKey(co.Id))
                    ApplicationSpace.Workspace.Project.TempNormalizeDict[nameLowerCase.ToLower()].Add(co.Id, uc);
            }
            else
            {
                Dictionary<Guid, UnitConversion> ucDict = new Dictionary<Guid, UnitConversion>();
                ucDict.Add(co.Id, uc);
                ApplicationSpace.Workspace.Project.TempNormalizeDict.Add(nameLowerCase.ToLower(), ucDict);
            }
        }
        /// <summary>
        /// Works like the input variant but for outputs: the value is the calculated total, the
        /// base year comes from OutputYear and the kind is Metric, so output names are adjusted as
        /// metrics.
        /// </summary>
        private void UpdateOutputInProjectNormalizeContainer(string columnName, CostObject co, CostObjectOutput output)
        {
            string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(output.Name, GlobalDefinitions.Kind.Metric);
            UnitConversion uc = new UnitConversion();
            uc.ValueTypeShortName = output.DataType;
            uc.Unit = output.Units;
            uc.Value = output.CalculatedValue.Total;
            if (output.Country != "")
            {
                Country country = ApplicationSpace.Workspace.Countries.GetCountry(Convert.ToInt32(output.Country));
                if (country != null)
                {
                    uc.CountryCode = country.CountryCode;
                }
            }
            uc.EconomicBaseYear = output.OutputYear;
            uc.Kind = GlobalDefinitions.Kind.Metric;
            ApplicationSpace.ParseColumnHeaderEngine.ContructFullUnit(uc); // update the Full Unit

            if (ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(nameLowerCase.ToLower()))
            {
                if (!ApplicationSpace.Workspace.Project.TempNormalizeDict[nameLowerCase.ToLower()].ContainsKey(co.Id))
                    ApplicationSpace.Workspace.Project.TempNormalizeDict[nameLowerCase.ToLower()].Add(co.Id, uc);
            }
            else
            {
                Dictionary<Guid, UnitConversion> ucDict = new Dictionary<Guid, UnitConversion>();
                ucDict.Add(co.Id, uc);
                ApplicationSpace.Workspace.Project.TempNormalizeDict.Add(nameLowerCase.ToLower(), ucDict);
            }
        }
        /// <summary>
        /// Attribute variant: the name and data type come from the attribute definition, while
        /// units, value, country and base year come from the attribute itself. Unlike the input and
        /// output variants, the inner Add has no guard. Each name and cost object pair must arrive
        /// only once, or Dictionary.Add throws and Paste reports the error.
        /// </summary>
        private void UpdateAttributeInProjectNormalizeContainer(string columnName, CostObject co, CostObjectAttribute attribute, AttributeDefinition attDef)
        {
            string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(attDef.Name, GlobalDefinitions.Kind.Attribute);
            UnitConversion uc = new UnitConversion();
            uc.ValueTypeShortName = attDef.DataType;
            uc.Unit = attribute.Units;
            uc.Value = attribute.UserValue.Total;

            if (attribute.Country != "")
            {
                Country country = ApplicationSpace.Workspace.Countries.GetCountry(Convert.ToInt32(attribute.Country));
                if (country != null)
                {
                    uc.CountryCode = country.CountryCode;
                }
            }
            uc.EconomicBaseYear = attribute.EconomicBaseYear;
            uc.Kind = GlobalDefinitions.Kind.Attribute;
            ApplicationSpace.ParseColumnHeaderEngine.ContructFullUnit(uc); // update the Full Unit

            if (ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(nameLowerCase.ToLower()))
            {
                ApplicationSpace.Workspace.Project.TempNormalizeDict[nameLowerCase.ToLower()].Add(co.Id, uc);
            }
            else
            {
                Dictionary<Guid, UnitConversion> ucDict = new Dictionary<Guid, UnitConversion>();
                ucDict.Add(co.Id, uc);
                ApplicationSpace.Workspace.Project.TempNormalizeDict.Add(nameLowerCase.ToLower(), ucDict);
            }
        }
        /// <summary>
        /// Activity property variant. The key is built from the columnName argument, which is the
        /// grid column header, rather than from the property's own name, and the kind is Input. As
        /// with attributes, the inner Add requires each name and cost object pair to be new.
        /// </summary>
        private void UpdateActPropertyInProjectNormalizeContainer(string columnName, CostObject co, ActivityProperty activityProperty)
        {
            string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(columnName, GlobalDefinitions.Kind.Input);
            UnitConversion uc = new UnitConversion();
            uc.ValueTypeShortName = activityProperty.DataType;
            uc.Unit = activityProperty.Units;
            uc.Value = activityProperty.Value;

            if (activityProperty.Country != "")
            {
                Country country = ApplicationSpace.Workspace.Countries.GetCountry(Convert.ToInt32(activityProperty.Country));
                if (country != null)
                {
                    uc.CountryCode = country.CountryCode;
                }
            }
            uc.EconomicBaseYear = activityProperty.EconomicBaseYear;
            uc.Kind = GlobalDefinitions.Kind.Input;
            ApplicationSpace.ParseColumnHeaderEngine.ContructFullUnit(uc); // update the Full Unit

            if (ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(nameLowerCase.ToLower()))
            {
                ApplicationSpace.Workspace.Project.TempNormalizeDict[nameLowerCase.ToLower()].Add(co.Id, uc);
            }
            else
            {
                Dictionary<Guid, UnitConversion> ucDict = new Dictionary<Guid, UnitConversion>();
                ucDict.Add(co.Id, uc);
                ApplicationSpace.Workspace.Project.TempNormalizeDict.Add(nameLowerCase.ToLower(), ucDict);
            }
        }
        /// <summary>
        /// Resource property variant, the same as the activity one apart from the source type. It
        /// is keyed from columnName as an Input, takes the value as it is, and has the same
        /// one-entry-per-name-and-cost-object requirement.
        /// </summary>
        private void UpdateResPropertyInProjectNormalizeContainer(string columnName, CostObject co, ResourceProperty resourceProperty)
        {
            string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(columnName, GlobalDefinitions.Kind.Input);
            UnitConversion uc = new UnitConversion();
            uc.ValueTypeShortName = resourceProperty.DataType;
            uc.Unit = resourceProperty.Units;
            uc.Value = resourceProperty.Value;

            if (resourceProperty.Country != "")
            {
                Country country = ApplicationSpace.Workspace.Countries.GetCountry(Convert.ToInt32(resourceProperty.Country));
                if (country != null)
                {
                    uc.CountryCode = country.CountryCode;
                }
            }
            uc.EconomicBaseYear = resourceProperty.EconomicBaseYear;
            uc.Kind = GlobalDefinitions.Kind.Input;
            ApplicationSpace.ParseColumnHeaderEngine.ContructFullUnit(uc); // update the Full Unit

            if (ApplicationSpace.Workspace.Project.TempNormalizeDict.ContainsKey(nameLowerCase.ToLower()))
            {
                ApplicationSpace.Workspace.Project.TempNormalizeDict[nameLowerCase.ToLower()].Add(co.Id, uc);
            }
            else
            {
                Dictionary<Guid, UnitConversion> ucDict = new Dictionary<Guid, UnitConversion>();
                ucDict.Add(co.Id, uc);
                ApplicationSpace.Workspace.Project.TempNormalizeDict.Add(nameLowerCase.ToLower(), ucDict);
            }
        }

        /// <summary>
        /// Turns TempCostObjects into a flat table for import validation, with one row per cost
        /// object. The first pass creates every column the rows will need: four fixed ones, then
        /// one per distinct name in order of first appearance. The second pass fills the rows and
        /// records each value's unit data in TempNormalizeDict. Cells for names a cost object lacks
        /// stay DBNull. Both passes must compute the same lowercase keys, or the dictionary lookups
        /// in the second pass throw KeyNotFoundException.
        /// </summary>
        private DataTable GenerateDataTableForValidation()
        {
            Dictionary<string, int> longNameLowerCaseToColumnIndexDict = new Dictionary<string, int>();
            System.Data.DataTable dt = new System.Data.DataTable();

            dt.TableName = "Cost Objects";
            dt.Columns.Add("Id", typeof(String));
            dt.Columns.Add("Name", typeof(String));
            dt.Columns.Add("Definition Name", typeof(String));
            dt.Columns.Add("Worksheet Set", typeof(String));

            IDictionaryEnumerator pEnum = ApplicationSpace.Workspace.Project.TempCostObjects.GetEnumerator();
            while (pEnum.MoveNext())
            {
                CostObject co = (CostObject)(pEnum.Value);
                IDictionaryEnumerator enumInput = co.Inputs.GetEnumerator();
                while (enumInput.MoveNext())
                {
                    CostObjectInput input = (CostObjectInput)enumInput.Value;
                    UpdateLongNameLowerCaseToColumnIndexDict(dt, longNameLowerCaseToColumnIndexDict, input.Name, input.DataType, input.Units, input.Country, input.EconomicBaseYear, GlobalDefinitions.Kind.Input);
                }
                IDictionaryEnumerator enumOutput = co.Outputs.GetEnumerator();
                while (enumOutput.MoveNext())
                {
                    CostObjectOutput output = (CostObjectOutput)(enumOutput.Value);
                    UpdateLongNameLowerCaseToColumnIndexDict(dt, longNameLowerCaseToColumnIndexDict, output.Name, output.DataType, output.Units, output.Country, output.OutputYear, GlobalDefinitions.Kind.Metric);
                }
                IDictionaryEnumerator enumAttribute = co.Attributes.GetEnumerator();
                while (enumAttribute.MoveNext())
                {
                    CostObjectAttribute attribute = (CostObjectAttribute)(enumAttribute.Value);
                    // The attribute's display name and data type come from its definition in
                    // TempAttributeDefinitions, looked up by InternalName, so the pasted
                    // definitions must cover every attribute.
                    AttributeDefinition attDef = (AttributeDefinition)ApplicationSpace.Workspace.Project.TempAttributeDefinitions[attribute.InternalName];
                    UpdateLongNameLowerCaseToColumnIndexDict(dt, longNameLowerCaseToColumnIndexDict, attDef.Name, attDef.DataType, attribute.Units, attribute.Country, attribute.EconomicBaseYear, GlobalDefinitions.Kind.Attribute);
                }

                // Activity and resource multipliers become columns only when CopyActResMultipliers
                // is set. The fill pass checks the same option, so turning it off drops both the
                // columns and their values. Their headers are typed as Number, with no units or
                // country and the current time as base year.
                if (ApplicationSpace.ApplicationOptions.CopyActResMultipliers)
                {
                    IDictionaryEnumerator enumAct = co.Activities.GetEnumerator();
                    while (enumAct.MoveNext())
                    {
                        Activity act = (Activity)(enumAct.Value);
                        IDictionaryEnumerator enumActProperty = act.ActivityProperties.GetEnumerator();
                        while (enumActProperty.MoveNext())
                        {
                            ActivityProperty activityProperty = (ActivityProperty)(enumActProperty.Value);
                            UpdateLongNameLowerCaseToColumnIndexDict(dt, longNameLowerCaseToColumnIndexDict, act.GetColumnNameForInput(activityProperty.Name),
                                "Number", "", "", System.DateTime.Now, GlobalDefinitions.Kind.Input);
                        }

                        IDictionaryEnumerator enumRes = act.Resources.GetEnumerator();
                        while (enumRes.MoveNext())
                        {
                            Resource res = (Resource)(enumRes.Value);
                            IDictionaryEnumerator enumResProperty = res.ResourceProperties.GetEnumerator();
                            while (enumResProperty.MoveNext())
                            {
                                ResourceProperty resourceProperty = (ResourceProperty)(enumResProperty.Value);
                                UpdateLongNameLowerCaseToColumnIndexDict(dt, longNameLowerCaseToColumnIndexDict, res.GetColumnNameForInput(act.Name, resourceProperty.Name),
                                    "Number", "", "", System.DateTime.Now, GlobalDefinitions.Kind.Input);
                            }
                        }
                    }
                }
            }

            // The first pass touches only dt and the column dictionary, so TempCostObjects is
            // unchanged and Reset can restart the same enumerator for the fill pass.
            pEnum.Reset();
            while (pEnum.MoveNext())
            {
                CostObject co = (CostObject)(pEnum.Value);
                DataRow row = dt.NewRow();
                row["Id"] = co.Id.ToString();
                row["Name"] = co.Name;
                row["Definition Name"] = co.DefinitionName;
                row["Worksheet Set"] = co.WorksheetSet;

                IDictionaryEnumerator enumInput = co.Inputs.GetEnumerator();
                while (enumInput.MoveNext())
                {
                    CostObjectInput input = (CostObjectInput)(enumInput.Value);
                    string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(input.Name, GlobalDefinitions.Kind.Input).ToLower();
                    int columnIndex = longNameLowerCaseToColumnIndexDict[nameLowerCase];
                    string columnName = dt.Columns[columnIndex].ColumnName;

                    // Inputs always go in through GenerateTotalWithTemporalDataString, without the
                    // date, text and number handling used for outputs and attributes.
                    row[columnIndex] = input.UserValue.GenerateTotalWithTemporalDataString(co, input);
                    UpdateInputInProjectNormalizeContainer(columnName, co, input);
                }

                IDictionaryEnumerator enumOutput = co.Outputs.GetEnumerator();
                while (enumOutput.MoveNext())
                {
                    CostObjectOutput output = (CostObjectOutput)(enumOutput.Value);
                    string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(output.Name, GlobalDefinitions.Kind.Metric).ToLower();
                    int columnIndex = longNameLowerCaseToColumnIndexDict[nameLowerCase];
                    string columnName = dt.Columns[columnIndex].ColumnName;

                    // Output cells depend on the data type, compared case-insensitively. Date
                    // totals are reformatted for the current culture and Text is copied raw.
                    // Anything else is parsed with the invariant culture and written back with the
                    // current one: with a comma-decimal culture, "1,234.5" parses to 1234.5
                    // (NumberStyles.Any allows the thousands separator) and is stored as "1234,5".
                    // A total that does not parse is replaced by the temporal-data string.
                    if (0 == string.Compare(output.DataType, "Date", true))
                    {
                        row[columnIndex] = GlobalDefinitions.ConvertDateString(output.CalculatedValue.Total, System.Globalization.CultureInfo.CurrentCulture);
                    }
                    else if (0 == string.Compare(output.DataType, "Text", true))
                    {
                        row[columnIndex] = output.CalculatedValue.Total;
                    }
                    else
                    {
                        double result;
                        bool parsed = Double.TryParse(output.CalculatedValue.Total, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out result);
                        if (parsed == true)
                        {
                            row[columnIndex] = result.ToString();
                        }
                        else
                        {
                            row[columnIndex] = output.CalculatedValue.GenerateCalculatedTotalWithTemporalDataString(co, output);
                        }
                    }

                    UpdateOutputInProjectNormalizeContainer(columnName, co, output);
                }

                IDictionaryEnumerator enumAttribute = co.Attributes.GetEnumerator();
                while (enumAttribute.MoveNext())
                {
                    CostObjectAttribute attribute = (CostObjectAttribute)(enumAttribute.Value);
                    AttributeDefinition attDef = (AttributeDefinition)ApplicationSpace.Workspace.Project.TempAttributeDefinitions[attribute.InternalName];
                    string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(attDef.Name, GlobalDefinitions.Kind.Attribute).ToLower();
                    int columnIndex = longNameLowerCaseToColumnIndexDict[nameLowerCase];
                    string columnName = dt.Columns[columnIndex].ColumnName;

                    // Same typing as for outputs, except that a number that fails to parse is
                    // stored as the raw total instead of a temporal-data string.
                    if (0 == string.Compare(attDef.DataType, "Date", true))
                    {
                        row[columnIndex] = GlobalDefinitions.ConvertDateString(attribute.UserValue.Total, System.Globalization.CultureInfo.CurrentCulture);
                    }
                    else if (0 == string.Compare(attDef.DataType, "Text", true))
                    {
                        row[columnIndex] = attribute.UserValue.Total;
                    }
                    else
                    {
                        double result;
                        bool parsed = Double.TryParse(attribute.UserValue.Total, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out result);
                        if (parsed == true)
                        {
                            row[columnIndex] = result.ToString();
                        }
                        else
                        {
                            row[columnIndex] = attribute.UserValue.Total;
                        }
                    }

                    UpdateAttributeInProjectNormalizeContainer(columnName, co, attribute, attDef);
                }

                if (ApplicationSpace.ApplicationOptions.CopyActResMultipliers)
                {
                    IDictionaryEnumerator enumAct = co.Activities.GetEnumerator();
                    while (enumAct.MoveNext())
                    {
                        Activity act = (Activity)(enumAct.Value);
                        IDictionaryEnumerator enumActProperty = act.ActivityProperties.GetEnumerator();
                        while (enumActProperty.MoveNext())
                        {
                            ActivityProperty activityProperty = (ActivityProperty)(enumActProperty.Value);
                            string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(act.GetColumnNameForInput(activityProperty.Name), GlobalDefinitions.Kind.Input).ToLower();
                            int columnIndex = longNameLowerCaseToColumnIndexDict[nameLowerCase];
                            string columnName = dt.Columns[columnIndex].ColumnName;

                            // Activity and resource property values are stored as they are, with
                            // no parsing by data type.
                            row[columnIndex] = activityProperty.Value;
                            UpdateActPropertyInProjectNormalizeContainer(columnName, co, activityProperty);
                        }

                        IDictionaryEnumerator enumRes = act.Resources.GetEnumerator();
                        while (enumRes.MoveNext())
                        {
                            Resource res = (Resource)(enumRes.Value);
                            IDictionaryEnumerator enumResProperty = res.ResourceProperties.GetEnumerator();
                            while (enumResProperty.MoveNext())
                            {
                                ResourceProperty resourceProperty = (ResourceProperty)(enumResProperty.Value);
                                string nameLowerCase = ApplicationSpace.Workspace.AdjustColumnNameForConfliction(res.GetColumnNameForInput(act.Name, resourceProperty.Name), GlobalDefinitions.Kind.Input).ToLower();
                                int columnIndex = longNameLowerCaseToColumnIndexDict[nameLowerCase];
                                string columnName = dt.Columns[columnIndex].ColumnName;

                                row[columnIndex] = resourceProperty.Value;
                                UpdateResPropertyInProjectNormalizeContainer(columnName, co, resourceProperty);
                            }
                        }
                    }
                }

                dt.Rows.Add(row);
            }

            // The key is set after all rows are added, so the Id values must be distinct; a
            // repeated Id makes the assignment throw.
            dt.PrimaryKey = new DataColumn[] { dt.Columns["Id"] };
            return dt;
        }
    }
}
