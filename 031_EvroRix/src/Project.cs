/*
 * Holds the state of one open project: its name, status flags, mode enums, source and destination
 * column info, and two parallel sets of containers, a main set and a temp set. Each set holds a
 * cost-object id tree, cost objects keyed by Guid, attribute definitions, and ColumnInfos keyed by
 * lower-case long names or mangled names. Temp containers are filled first and
 * UpdateLowerCaseLongNameToUNCInTempContainers builds their long-name ColumnInfos.
 * AddTempConatainersToMainContainers then merges temp into main without overwriting existing keys.
 * GetMangledColumnName appends kind suffixes to avoid name clashes, while GetUnMangledColumnName
 * and GetColumnInfoByColumnName strip them to reach the long-name entries. Several members read
 * the shared ApplicationSpace.Workspace.Project rather than this instance.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Windows.Forms;

namespace EvroRix
{
    /// <summary>
    /// To hold "a Project and its cost object and column containers".
    /// </summary>
    public class Project
    {
        #region Property Fields
        private string m_name = "";
        /// <summary>
        /// Changed only through the IsDirty setter's license and open-state rules, or reset
        /// directly by SetDefaultValues.
        /// </summary>
        private bool m_isDirty = false;
        private bool m_isOpen = false;
        /// <summary>
        /// These three enum defaults are restored by SetDefaultValues, so a change here must be
        /// mirrored there.
        /// </summary>
        private GlobalDefinitions.ProjectActionEnum m_projectActionEnum = GlobalDefinitions.ProjectActionEnum.Search;
        private GlobalDefinitions.MessageEnum m_messageEnum = GlobalDefinitions.MessageEnum.BroadCastMessage; // the message that will be sent to the sub
        private GlobalDefinitions.MainDataSourceEnum m_mainDataSourceEnum = GlobalDefinitions.MainDataSourceEnum.MainData;// analysis by tree or by table
        #endregion Property Fields
        #region Backing Fields
        /// <summary>
        /// Cleared together with m_completedNotAllSameNumericColumnList whenever IsOpen is set to
        /// false.
        /// </summary>
        private List<string> m_independentVariableToCheckList = new List<string>();
        private List<string> m_completedNotAllSameNumericColumnList = new List<string>();
        /// <summary>
        /// Unlike the two lists above, this list is not cleared by IsOpen = false or by
        /// SetDefaultValues.
        /// </summary>
        private List<string> m_numericColumnList = new List<string>();// numeric column got from basedata, used for reconstruct process
        /// <summary>
        /// SetDefaultValues writes the same literal back, so both places must agree.
        /// </summary>
        private string m_defaultCountryCode = "USA"; // country code used for dest RateSet, csv file could supply this value(it would override default value)
        private bool m_applyConversion = false;//Apply currency conversion and economic adjustment to the base data before calculating searches and regression
        /// <summary>
        /// SetDefaultValues replaces both ColumnInfo objects with new ones rather than clearing
        /// them, so a reference taken earlier keeps the old values.
        /// </summary>
        private ColumnInfo m_srcColumnInfo = new ColumnInfo();
        private ColumnInfo m_dstnColumnInfo = new ColumnInfo();
        #region Right Panel Fields
        private TreeView m_costObjectIdTree = new TreeView();    // all CostObjectID to TreeView(name for a TreeView of CostObjectID)
        /// <summary>
        /// Keys are Guids and values are CostObject, as the casts in
        /// AddTempConatainersToMainContainers require; insertion order is kept, and merged temp
        /// entries go at the end.
        /// </summary>
        private OrderedDictionary m_costObjects = new OrderedDictionary();  // all CostObject to dictionary(key for costObject check precedence, value for CostObject)
        /// <summary>
        /// Keyed by an attribute's internal name string, which is the key the merge checks before
        /// adding.
        /// </summary>
        private AttributeDefinitions m_attributeDefinitions = new AttributeDefinitions();// all AttributeDefinition to dictionary
        #endregion Right Panel Fields
        #region InputLongNameLowerCaseColInfos & OutputLongNameLowerCaseColInfos are used for checking name change between load saved project and reconstruct process
        /// <summary>
        /// Keys are long names in lower case, so lookups here ignore case;
        /// GetColumnInfoByColumnName and GetUnMangledColumnName lower-case their input before
        /// probing.
        /// </summary>
        private ColumnInfos m_inputLongNameLowerCaseColInfos = new ColumnInfos();
        // key stand for lower case long name
        // UnitConversion object stand for original state
        private ColumnInfos m_outputLongNameLowerCaseColInfos = new ColumnInfos();// as above
        private ColumnInfos m_attributeLongNameLowerCaseColInfos = new ColumnInfos();// as above
        #endregion InputLongNameLowerCaseColInfos & OutputLongNameLowerCaseColInfos
        /// <summary>
        /// stand for name given in CostObject dialog AFTER application mangle; 
        /// if a column name is long name and its UnitConversion.Kind is not attribute, key still stand for long name
        /// if a column name is calibrated input name and its UnitConversion.Kind is not attribute or metric
        /// then column name is mangled as LongName+_input; 
        /// </summary>
        private ColumnInfos m_mangledColumnNameColInfos = new ColumnInfos();// couldn't be the same column name as those in InputLongNameUNCDict/OutputLongNameUNCDict/
        /// <summary>
        /// List lookups are case-sensitive, so the merge treats names differing only in case as
        /// distinct entries.
        /// </summary>
        private List<string> m_mangledTemporalColumnNameList = new List<string>();// stand for temporal column name append at end of columns with null value

        #region Temporal Project Fields
        /// <summary>
        /// Expected to have a single root node; only that root's children are carried into the main
        /// tree on merge.
        /// </summary>
        private TreeView m_tempCostObjectIdTree = new TreeView();    // all CostObjectID to TreeView(name for a TreeView of CostObjectID)
        private OrderedDictionary m_tempCostObjects = new OrderedDictionary();  // all CostObject to dictionary(key for costObject check precedence, value for CostObject)
        private AttributeDefinitions m_tempAttributeDefinitions = new AttributeDefinitions();

        #region 
        private ColumnInfos m_tempInputLongNameLowerCaseColInfos = new ColumnInfos();
        private ColumnInfos m_tempOutputLongNameLowerCaseColInfos = new ColumnInfos();
        private ColumnInfos m_tempAttributeLongNameLowerCaseColInfos = new ColumnInfos();
        private ColumnInfos m_tempMangledColumnNameColInfos = new ColumnInfos();
        /// <summary>
        /// Temp-only: ClearTempContainers empties it, but AddTempConatainersToMainContainers does
        /// not carry it into any main container.
        /// </summary>
        private Dictionary<string, Dictionary<Guid, UnitConversion>> m_tempNormalizeDict = new Dictionary<string, Dictionary<Guid, UnitConversion>>();
        private List<string> m_tempMangledTemporalColumnNameList = new List<string>();// stand for temporal column name append at end of columns with null value
        #endregion
        #endregion Temporal Fields

        #endregion Backing Fields

        #region Property Methods
        public string Name
        {
            get { return m_name; }
            set { m_name = value; }
        }

        /// <summary>
        /// Dirty tracking is off when unlicensed and ignored while the project is closed or being
        /// opened.
        /// </summary>
        public bool IsDirty
        {
            get { return m_isDirty; }
            set
            {
                // Without a license the flag is forced to false whatever value is assigned, so
                // callers never see an unlicensed project as dirty.
                if (!ApplicationSpace.IsLicensed)
                {
                    m_isDirty = false;
                    return;
                }

                // The action check reads the workspace's project, not necessarily this instance.
                // Assignments made while that project's action is Open are dropped, so loading
                // does not mark the project dirty. Assignments while this project is closed are
                // also dropped and leave the old value.
                if (m_isOpen && ApplicationSpace.Workspace.Project.ProjectActionEnum != GlobalDefinitions.ProjectActionEnum.Open)
                {
                    m_isDirty = value;
                }
            }
        }

        /// <summary>
        /// Setting the flag always runs the side effects below, even when the value does not
        /// change.
        /// </summary>
        public bool IsOpen
        {
            get { return m_isOpen; }
            set
            {
                m_isOpen = value;
                if (m_isOpen)
                {
                    // Opening resets the last-highlighted grid state held in GlobalDefinitions.
                    GlobalDefinitions.ResetLastHighlightDGVs();
                }
                else
                {
                    // Closing empties the workspace's highlight dictionary and the two per-session
                    // column lists. The cost-object and column containers are left intact;
                    // ClearMainContainers and ClearTempContainers handle those.
                    ApplicationSpace.Workspace.LastHighlightedDGVInControlsDict.Clear();
                    m_independentVariableToCheckList.Clear();
                    m_completedNotAllSameNumericColumnList.Clear();
                }
            }
        }

        public string DefaultCountryCode
        {
            get { return m_defaultCountryCode; }
            set { m_defaultCountryCode = value; } //used in CSV dialog to set this property
        }

        public bool ApplyConversion
        {
            get { return m_applyConversion; }
            set { m_applyConversion = value; }
        }

        public ColumnInfo SrcColumnInfo
        {
            get { return m_srcColumnInfo; }
            set { m_srcColumnInfo = value; }
        }

        public ColumnInfo DstnColumnInfo
        {
            get { return m_dstnColumnInfo; }
            set { m_dstnColumnInfo = value; }
        }

        public GlobalDefinitions.ProjectActionEnum ProjectActionEnum
        {
            get { return m_projectActionEnum; }
            set { m_projectActionEnum = value; }
        }

        public GlobalDefinitions.MessageEnum MessageEnum
        {
            get { return m_messageEnum; }
            set { m_messageEnum = value; }
        }

        public GlobalDefinitions.MainDataSourceEnum MainDataSourceEnum
        {
            get { return m_mainDataSourceEnum; }
            set { m_mainDataSourceEnum = value; }
        }

        /// <summary>
        /// The list setters swap the list object itself, so the IsOpen setter clears whichever list
        /// was assigned last.
        /// </summary>
        public List<string> IndependentVariableToCheckList
        {
            get { return m_independentVariableToCheckList; }
            set { m_independentVariableToCheckList = value; }
        }

        public List<string> CompletedNotAllSameNumericColumnList
        {
            get { return m_completedNotAllSameNumericColumnList; }
            set { m_completedNotAllSameNumericColumnList = value; }
        }

        public List<string> NumericColumnList
        {
            get { return m_numericColumnList; }
            set { m_numericColumnList = value; }
        }

        public TreeView CostObjectIdTree
        {
            get { return m_costObjectIdTree; }
            set { m_costObjectIdTree = value; }
        }

        /// <summary>
        /// Replacing the dictionary here means ClearMainContainers and the merge act on the new
        /// object from then on.
        /// </summary>
        public OrderedDictionary CostObjects
        {
            get { return m_costObjects; }
            set { m_costObjects = value; }
        }

        public AttributeDefinitions AttributeDefinitions
        {
            get { return m_attributeDefinitions; }
            set { m_attributeDefinitions = value; }
        }

        public TreeView TempCostObjectIdTree
        {
            get { return m_tempCostObjectIdTree; }
            set { m_tempCostObjectIdTree = value; }
        }

        public OrderedDictionary TempCostObjects
        {
            get { return m_tempCostObjects; }
            set { m_tempCostObjects = value; }
        }

        public AttributeDefinitions TempAttributeDefinitions
        {
            get { return m_tempAttributeDefinitions; }
            set { m_tempAttributeDefinitions = value; }
        }

        //These ColumnInfos keys come from v15_BaseData.ProjectDbIO.GetColNameByProjectIdAndColName, not changable, NOTE: use for reconstruct process
        public ColumnInfos InputLongNameLowerCaseColInfos { get { return m_inputLongNameLowerCaseColInfos; } set { m_inputLongNameLowerCaseColInfos = value; } }
        public ColumnInfos OutputLongNameLowerCaseColInfos { get { return m_outputLongNameLowerCaseColInfos; } set { m_outputLongNameLowerCaseColInfos = value; } }
        public ColumnInfos AttributeLongNameLowerCaseColInfos { get { return m_attributeLongNameLowerCaseColInfos; } set { m_attributeLongNameLowerCaseColInfos = value; } }

        // This ColumnInfos's keys are all mangled name lower case
        public ColumnInfos MangledColumnNameColInfos { get { return m_mangledColumnNameColInfos; } set { m_mangledColumnNameColInfos = value; } }
        public List<string> MangledTemporalColumnNameList { get { return m_mangledTemporalColumnNameList; } set { m_mangledTemporalColumnNameList = value; } }

        //for temp model/cost object infos
        public ColumnInfos TempInputLongNameLowerCaseColInfos { get { return m_tempInputLongNameLowerCaseColInfos; } set { m_tempInputLongNameLowerCaseColInfos = value; } }
        public ColumnInfos TempOutputLongNameLowerCaseColInfos { get { return m_tempOutputLongNameLowerCaseColInfos; } set { m_tempOutputLongNameLowerCaseColInfos = value; } }
        public ColumnInfos TempAttributeLongNameLowerCaseColInfos { get { return m_tempAttributeLongNameLowerCaseColInfos; } set { m_tempAttributeLongNameLowerCaseColInfos = value; } }
        public ColumnInfos TempMangledColumnNameColInfos { get { return m_tempMangledColumnNameColInfos; } set { m_tempMangledColumnNameColInfos = value; } }
        public Dictionary<string, Dictionary<Guid, UnitConversion>> TempNormalizeDict { get { return m_tempNormalizeDict; } set { m_tempNormalizeDict = value; } }
        public List<string> TempMangledTemporalColumnNameList { get { return m_tempMangledTemporalColumnNameList; } set { m_tempMangledTemporalColumnNameList = value; } }
        #endregion Property Methods

        /// <summary>
        /// Resets the project to its default state and clears all containers
        /// </summary>
        public void SetDefaultValues()
        {
            // Assigns the backing fields directly, bypassing the IsDirty and IsOpen setters. The
            // license check and the highlight clearing do not run, and the two lists that IsOpen =
            // false would clear are left as they are.
            m_name = "";
            m_isDirty = false;
            m_isOpen = false;
            m_defaultCountryCode = "USA";
            m_applyConversion = false;
            m_srcColumnInfo = new ColumnInfo();
            m_dstnColumnInfo = new ColumnInfo();

            // Main containers are cleared before temp ones, but the two do not depend on each
            // other, so the order is free.
            ClearMainContainers();
            ClearTempContainers();

            // Resets the mode enums last; the container clears above do not read them.
            m_projectActionEnum = GlobalDefinitions.ProjectActionEnum.Search;
            m_messageEnum = GlobalDefinitions.MessageEnum.BroadCastMessage;
            m_mainDataSourceEnum = GlobalDefinitions.MainDataSourceEnum.MainData;

        }

        /// <summary>
        /// Clears each container in place rather than replacing it, so any caller holding a
        /// reference to one of them sees it empty afterwards. Nodes.Clear removes the root node as
        /// well, so the next merge creates a new Guid-named root.
        /// </summary>
        public void ClearMainContainers()
        {
            m_costObjectIdTree.Nodes.Clear();
            m_costObjects.Clear();
            m_attributeDefinitions.Clear();
            m_inputLongNameLowerCaseColInfos.Clear();
            m_outputLongNameLowerCaseColInfos.Clear();// used for reconstruct column
            m_attributeLongNameLowerCaseColInfos.Clear();
            m_mangledColumnNameColInfos.Clear();
            m_mangledTemporalColumnNameList.Clear();

        }

        /// <summary>
        /// Same as ClearMainContainers for the temp side, plus m_tempNormalizeDict, which has no
        /// main counterpart.
        /// </summary>
        public void ClearTempContainers()
        {
            m_tempCostObjectIdTree.Nodes.Clear();
            m_tempCostObjects.Clear();
            m_tempAttributeDefinitions.Clear();
            m_tempInputLongNameLowerCaseColInfos.Clear();
            m_tempOutputLongNameLowerCaseColInfos.Clear();
            m_tempAttributeLongNameLowerCaseColInfos.Clear();
            m_tempMangledColumnNameColInfos.Clear();
            m_tempMangledTemporalColumnNameList.Clear();
            m_tempNormalizeDict.Clear();

        }

        /// <summary>
        /// Merges everything in the temp containers into the main ones and does not clear the temp
        /// side. Every container only takes keys it lacks.
        /// </summary>
        public void AddTempConatainersToMainContainers()
        {
            // add temp cost object id tree
            if (m_tempCostObjectIdTree.Nodes.Count > 0)
            {
                // A main tree with no nodes gets a new root whose text is a fresh Guid string, so
                // there is always a Nodes[0] to attach temp children to. An existing main root is
                // reused as is.
                if (m_costObjectIdTree.Nodes.Count == 0)
                {
                    TreeNode mainRootNode = new TreeNode();
                    mainRootNode.Text = Guid.NewGuid().ToString();
                    m_costObjectIdTree.Nodes.Add(mainRootNode);
                }
                // Only the children of the temp root are attached. The temp root itself, also a
                // Guid-named node, is not carried over, so after merging the main tree has one
                // root holding both old and new branches.
                foreach (TreeNode node in m_tempCostObjectIdTree.Nodes[0].Nodes) //All temporal nodes has root node - Guid,which should be removed
                {
                    m_costObjectIdTree.Nodes[0].Nodes.Add(node);
                }
            }

            // add temp cost objects
            var tempCostObjectsEnumerator = m_tempCostObjects.GetEnumerator();
            while (tempCostObjectsEnumerator.MoveNext())
            {
                // A temp cost object whose Guid is already in the main project is skipped, and the
                // one in main is kept. Temp entries keep their order and go after the existing ones.
                if (!m_costObjects.Contains(tempCostObjectsEnumerator.Key))
                {
                    // The cost object is added as the same instance held by the temp dictionary,
                    // not a copy, so a later change through either dictionary shows in both until
                    // the temp side is cleared.
                    m_costObjects.Add((Guid)tempCostObjectsEnumerator.Key, (CostObject)tempCostObjectsEnumerator.Value);
                }
            }

            // add temp attribute definitions
            var tempAttributeDefinitionsEnumerator = m_tempAttributeDefinitions.GetEnumerator();
            while (tempAttributeDefinitionsEnumerator.MoveNext())
            {
                // The enumerator key is turned into a string because main attribute definitions
                // are looked up by internal-name string. An existing definition with that name
                // wins over the temp one.
                string tempInternalName = tempAttributeDefinitionsEnumerator.Key.ToString();
                if (!m_attributeDefinitions.Contains(tempInternalName))
                {
                    m_attributeDefinitions.Add(tempInternalName, (AttributeDefinition)tempAttributeDefinitionsEnumerator.Value); //attribute is unique
                }
            }

            foreach (KeyValuePair<string, ColumnInfo> entry in m_tempInputLongNameLowerCaseColInfos)
            {
                if (!m_inputLongNameLowerCaseColInfos.ContainsKey(entry.Key))
                {
                    // ColumnInfos are added through Copy(), unlike cost objects and attribute
                    // definitions, so main and temp column info can change independently
                    // afterwards. Keys already in main keep their current value.
                    m_inputLongNameLowerCaseColInfos.Add(entry.Key, entry.Value.Copy());
                }
            }
            foreach (KeyValuePair<string, ColumnInfo> entry in m_tempOutputLongNameLowerCaseColInfos)
            {
                if (!m_outputLongNameLowerCaseColInfos.ContainsKey(entry.Key))
                {
                    m_outputLongNameLowerCaseColInfos.Add(entry.Key, entry.Value.Copy());
                }
            }
            foreach (KeyValuePair<string, ColumnInfo> entry in m_tempAttributeLongNameLowerCaseColInfos)
            {
                if (!m_attributeLongNameLowerCaseColInfos.ContainsKey(entry.Key))
                {
                    m_attributeLongNameLowerCaseColInfos.Add(entry.Key, entry.Value.Copy());
                }
            }
            foreach (KeyValuePair<string, ColumnInfo> entry in m_tempMangledColumnNameColInfos)
            {
                if (!m_mangledColumnNameColInfos.ContainsKey(entry.Key))
                {
                    m_mangledColumnNameColInfos.Add(entry.Key, entry.Value.Copy());
                }
            }
            // Exact, case-sensitive match: "Cost" and "cost" would both be kept.
            foreach (string entry in m_tempMangledTemporalColumnNameList)
            {
                if (!m_mangledTemporalColumnNameList.Contains(entry))
                {
                    m_mangledTemporalColumnNameList.Add(entry);
                }
            }
        }

        /// <summary>
        /// Check if node is in CostObjectIdTree
        /// </summary>
        /// <param name="parentNode"></param>
        /// <param name="nodeText">string may be rootnode's or child node's NameInSystem or Name</param>
        /// <returns></returns> 
        public TreeNode GetTreeNode(TreeNode parentNode, string nodeText) //NOTE: nodeText will be EfficiencyModelWorkfileName, LaborModelWorkFileName
        {
            // Depth-first, pre-order search using exact, case-sensitive text matches. A null
            // parent or a null or empty text gives null, which also ends a recursion branch early.
            if (parentNode == null || string.IsNullOrEmpty(nodeText))
            {
                return null;
            }

            // The starting node itself can be the match, so passing the root with its own text
            // returns the root.
            if (parentNode.Text == nodeText)
            {
                return parentNode;
            }
            else
            {
                // Each child's text is checked before its subtree is searched, so the first match
                // in pre-order is returned. Siblings later in the list are searched only when the
                // earlier subtree had no match.
                foreach (TreeNode childNode in parentNode.Nodes)
                {
                    if (childNode.Text == nodeText)
                    {
                        return childNode;
                    }
                    // The recursive call checks childNode's text once more before descending; a
                    // null return means nothing was found below that child, and the loop moves on
                    // to the next sibling.
                    TreeNode firstFoundTreeNode = GetTreeNode(childNode, nodeText);
                    if (firstFoundTreeNode != null)
                    {
                        return firstFoundTreeNode;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Builds ColumnInfos for every input, output and attribute of each temp cost object and
        /// stores them under the lower-cased long name in this instance's temp long-name
        /// dictionaries. A name already present is skipped, so the first cost object that uses a
        /// name determines its ColumnInfo. The merge copies only what these dictionaries hold when
        /// it runs, so this must come before AddTempConatainersToMainContainers for these entries
        /// to reach the main side.
        /// </summary>
        public void UpdateLowerCaseLongNameToUNCInTempContainers()//call this method after call SoftwareRelationship.ReConstructWhenLoadProject
        {
            // Iterates the workspace project's temp cost objects but writes into this instance's
            // temp dictionaries.
            var tempCostObjectsEnumerator = ApplicationSpace.Workspace.Project.TempCostObjects.GetEnumerator();
            while (tempCostObjectsEnumerator.MoveNext())
            {
                CostObject costObject = (CostObject)tempCostObjectsEnumerator.Value;

                //NOTE: all below item contain long name
                //inputs
                var inputsEnumerator = costObject.Inputs.GetEnumerator();
                while (inputsEnumerator.MoveNext())
                {
                    CostObjectInput costObjectInput = (CostObjectInput)inputsEnumerator.Value;
                    // The key is the input name in lower case, so "Weight" and "weight" share one
                    // entry and the first spelling seen is the one kept in ColumnInfo.Name.
                    if (!m_tempInputLongNameLowerCaseColInfos.ContainsKey(costObjectInput.Name.ToLower()))
                    {
                        ColumnInfo columnInfo = new ColumnInfo();
                        columnInfo.Name = costObjectInput.Name;
                        columnInfo.UnitConversion.ValueTypeShortName = costObjectInput.DataType;
                        columnInfo.UnitConversion.Unit = costObjectInput.Units;
                        // Calibrated inputs get Kind.CalibratedInput and also set the calibration
                        // flag on CalibColumnInfo; other inputs get Kind.Input.
                        columnInfo.UnitConversion.Kind = costObjectInput.Calibrated ? GlobalDefinitions.Kind.CalibratedInput : GlobalDefinitions.Kind.Input;
                        columnInfo.UnitConversion.CalibColumnInfo.Calibrated = costObjectInput.Calibrated;
                        // Country and economic base year are filled in only for currency data
                        // types; other types keep the ColumnInfo defaults. The Country value goes
                        // through Convert.ToInt32 to get a country id, and the country list maps
                        // that id to a code.
                        if (ApplicationSpace.Workspace.DataTypes.IsCurrency(costObjectInput.DataType))
                        {
                            int countryID = Convert.ToInt32(costObjectInput.Country);
                            columnInfo.UnitConversion.CountryCode = ApplicationSpace.Workspace.Countries.GetCountry(countryID).CountryCode;
                            columnInfo.UnitConversion.EconomicBaseYear = costObjectInput.EconomicBaseYear;
                        }
                        // The full unit must be built before FullName, since FullName is composed
                        // from the name and the UnitConversion just completed.
                        ApplicationSpace.ParseColumnHeaderEngine.ContructFullUnit(columnInfo.UnitConversion);
                        columnInfo.FullName = ApplicationSpace.Workspace.ContructColumnNameWithUNCInfo(columnInfo.Name, columnInfo.UnitConversion);
                        m_tempInputLongNameLowerCaseColInfos.Add(costObjectInput.Name.ToLower(), columnInfo);
                    }
                }

                //outputs
                var outputsEnumerator = costObject.Outputs.GetEnumerator();
                while (outputsEnumerator.MoveNext())
                {
                    CostObjectOutput costObjectOutput = (CostObjectOutput)outputsEnumerator.Value;
                    if (!m_tempOutputLongNameLowerCaseColInfos.ContainsKey(costObjectOutput.Name.ToLower()))
                    {
                        ColumnInfo columnInfo = new ColumnInfo();
                        columnInfo.Name = costObjectOutput.Name;
                        columnInfo.UnitConversion.ValueTypeShortName = costObjectOutput.DataType;
                        columnInfo.UnitConversion.Unit = costObjectOutput.Units;
                        // Outputs always get Kind.Metric, which is the kind GetMangledColumnName
                        // and GetUnMangledColumnName use for output columns.
                        columnInfo.UnitConversion.Kind = GlobalDefinitions.Kind.Metric;
                        if (ApplicationSpace.Workspace.DataTypes.IsCurrency(costObjectOutput.DataType))
                        {
                            int countryID = Convert.ToInt32(costObjectOutput.Country);
                            columnInfo.UnitConversion.CountryCode = ApplicationSpace.Workspace.Countries.GetCountry(countryID).CountryCode;
                            // For outputs the economic base year comes from OutputYear, not from
                            // an EconomicBaseYear field as for inputs and attributes.
                            columnInfo.UnitConversion.EconomicBaseYear = costObjectOutput.OutputYear;
                        }
                        ApplicationSpace.ParseColumnHeaderEngine.ContructFullUnit(columnInfo.UnitConversion);
                        columnInfo.FullName = ApplicationSpace.Workspace.ContructColumnNameWithUNCInfo(columnInfo.Name, columnInfo.UnitConversion);
                        m_tempOutputLongNameLowerCaseColInfos.Add(costObjectOutput.Name.ToLower(), columnInfo);
                    }
                }

                //attributes
                var attributesEnumerator = costObject.Attributes.GetEnumerator();
                while (attributesEnumerator.MoveNext())
                {
                    CostObjectAttribute costObjectAttribute = (CostObjectAttribute)attributesEnumerator.Value;
                    // An attribute's name and data type come from its definition in the
                    // workspace's temp attribute definitions, looked up by internal name. Its
                    // units, country and base year come from the cost object's own attribute.
                    AttributeDefinition attributeDefinition = (AttributeDefinition)ApplicationSpace.Workspace.Project.TempAttributeDefinitions[costObjectAttribute.InternalName];
                    if (attributeDefinition == null)
                    {
                        // A cost-object attribute whose internal name has no definition stops the
                        // whole method. Entries already added for earlier cost objects stay in the
                        // temp dictionaries.
                        throw new Exception(String.Format("AttributeDefinition: \"{0}\" is not found!", costObjectAttribute.InternalName));
                    }
                    // Keyed by the definition's name, not the internal name, so two internal names
                    // sharing one definition name produce a single entry.
                    if (!m_tempAttributeLongNameLowerCaseColInfos.ContainsKey(attributeDefinition.Name.ToLower()))
                    {
                        ColumnInfo columnInfo = new ColumnInfo();
                        columnInfo.Name = attributeDefinition.Name;
                        columnInfo.UnitConversion.ValueTypeShortName = attributeDefinition.DataType;
                        columnInfo.UnitConversion.Unit = costObjectAttribute.Units;
                        columnInfo.UnitConversion.Kind = GlobalDefinitions.Kind.Attribute;
                        if (ApplicationSpace.Workspace.DataTypes.IsCurrency(attributeDefinition.DataType))
                        {
                            int countryID = Convert.ToInt32(costObjectAttribute.Country);
                            columnInfo.UnitConversion.CountryCode = ApplicationSpace.Workspace.Countries.GetCountry(countryID).CountryCode;
                            columnInfo.UnitConversion.EconomicBaseYear = costObjectAttribute.EconomicBaseYear;
                        }
                        ApplicationSpace.ParseColumnHeaderEngine.ContructFullUnit(columnInfo.UnitConversion);
                        columnInfo.FullName = ApplicationSpace.Workspace.ContructColumnNameWithUNCInfo(columnInfo.Name, columnInfo.UnitConversion);
                        m_tempAttributeLongNameLowerCaseColInfos.Add(attributeDefinition.Name.ToLower(), columnInfo);
                    }
                }
            }
        }

        /// <summary>
        /// Used in check tree
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="kind"></param>
        /// <returns></returns>
        public string GetMangledColumnName(string columnName, GlobalDefinitions.Kind kind,
            ColumnInfos tempInputNameUNCDict, ColumnInfos tempMetricNameUNCDict, ColumnInfos tempAttributeNameUNCDict,
            ColumnInfos inputNameUNCDict, ColumnInfos metricNameUNCDict, ColumnInfos attributeNameUNCDict)
        {
            // Produces the column name a given kind will use in the data table, adding a kind
            // suffix until the name no longer clashes. The case of the caller's text is kept and
            // the suffix is appended in lower case, while every lookup uses the lower-cased name.
            // An existing mangled entry of the same kind counts as a match and is reused. Kinds
            // other than input, calibrated input, metric and attribute throw.
            string workingName = columnName; // if the name is changed its case, then KEY in old name-lower case pair should be delete
            string workingLowerCaseName = workingName.ToLower();
            bool ok = true;
            if (kind == GlobalDefinitions.Kind.Input || kind == GlobalDefinitions.Kind.CalibratedInput)
            {
                // Input example: "Weight" with "weight" already mangled as a Metric gives
                // "Weight_input". If "weight_input" also exists with a non-input kind, it becomes
                // "Weight_input_input", and so on until a free or same-kind name is found. Temp
                // long-name dictionaries are not consulted for inputs.
                while (ok)
                {
                    if (m_mangledColumnNameColInfos.ContainsKey(workingLowerCaseName))
                    {
                        if (m_mangledColumnNameColInfos[workingLowerCaseName].UnitConversion.Kind == GlobalDefinitions.Kind.Input ||
                            m_mangledColumnNameColInfos[workingLowerCaseName].UnitConversion.Kind == GlobalDefinitions.Kind.CalibratedInput)
                        {
                            ok = false;
                        }
                        else
                        {
                            workingName = workingName + "_input";// reconstruct column name
                            workingLowerCaseName = workingName.ToLower();
                        }
                    }
                    else
                    {
                        ok = false;
                    }
                }
                return workingName;
            }
            else if (kind == GlobalDefinitions.Kind.Metric)
            {
                // Metric names first avoid temp input and temp attribute long names. For example,
                // "Cost" with "cost" in tempInputNameUNCDict becomes "Cost_metric" before the
                // mangled dictionary check. The outer loop then repeats until a free or
                // Metric-kind mangled name is reached.
                while (ok)
                {
                    // append suffix
                    while (tempInputNameUNCDict.ContainsKey(workingLowerCaseName) || tempAttributeNameUNCDict.ContainsKey(workingLowerCaseName))
                    {
                        workingName = workingName + "_metric";
                        workingLowerCaseName = workingName.ToLower();
                    }
                    if (m_mangledColumnNameColInfos.ContainsKey(workingLowerCaseName))
                    {
                        if (m_mangledColumnNameColInfos[workingLowerCaseName].UnitConversion.Kind == GlobalDefinitions.Kind.Metric)
                        {
                            ok = false;
                        }
                        else
                        {
                            workingName = workingName + "_metric";
                            workingLowerCaseName = workingName.ToLower();
                        }
                    }
                    else
                    {
                        ok = false;
                    }
                }
                return workingName;
            }
            else if (kind == GlobalDefinitions.Kind.Attribute)
            {
                // Attribute names avoid temp input and temp metric long names in the same way,
                // then the mangled dictionary. Example: "Size" with "size" in
                // tempMetricNameUNCDict becomes "Size_attribute".
                while (ok)
                {
                    while (tempInputNameUNCDict.ContainsKey(workingLowerCaseName) || tempMetricNameUNCDict.ContainsKey(workingLowerCaseName))
                    {
                        workingName = workingName + "_attribute";
                        workingLowerCaseName = workingName.ToLower();
                    }
                    if (m_mangledColumnNameColInfos.ContainsKey(workingLowerCaseName))
                    {
                        if (m_mangledColumnNameColInfos[workingLowerCaseName].UnitConversion.Kind == GlobalDefinitions.Kind.Attribute)
                        {
                            ok = false;
                        }
                        else
                        {
                            workingName = workingName + "_attribute";
                            workingLowerCaseName = workingName.ToLower();
                        }
                    }
                    else
                    {
                        ok = false;
                    }
                }
                return workingName;
            }
            else
            {
                throw new Exception("Invalid Kind!");
            }
        }
        /// <summary>
        /// Removes the kind suffix from a mangled column name
        /// </summary>
        /// <param name="mangledColumnName">key used in datatable, it may already exist</param>
        /// <param name="isTempContainer"></param>
        /// <returns>the column name without its kind suffix, for instance "USA_CurrentYear_0_-1_2013_USD"</returns>
        public string GetUnMangledColumnName(string mangledColumnName, bool isTempContainer)
        {
            // Turns a data-table column name back into a name without its kind suffix. The lookups
            // go through ApplicationSpace.Workspace.Project, using the temp or the main
            // dictionaries depending on isTempContainer. A name that is already a long-name key in
            // any of the three long-name dictionaries comes back unchanged.
            string workingColumnName = mangledColumnName;
            string workingLowerCaseColumnName = mangledColumnName.ToLower();

            if (isTempContainer)
            {
                if (ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName)
                    || ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName)
                    || ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName))
                {
                    return workingColumnName;
                }
                //column is not longname
                UnitConversion unitConversion = null;
                // The mangled entry's UnitConversion, if any, only selects one of the Kind
                // branches below.
                if (ApplicationSpace.Workspace.Project.TempMangledColumnNameColInfos.ContainsKey(workingLowerCaseColumnName))//means column doesn't contain suffix
                {
                    unitConversion = ApplicationSpace.Workspace.Project.TempMangledColumnNameColInfos[workingLowerCaseColumnName].UnitConversion;
                }

                // In the temp branch the three suffix checks are independent ifs. "_input" and
                // "_metric" are matched case-sensitively on the working name, "_attribute" on the
                // lower-cased original. Only the last occurrence is removed: "Cost_metric" becomes
                // "Cost", and "Cost_metric_metric" becomes "Cost_metric". Because i must be
                // greater than 0, a name that is only the suffix is kept whole.
                if (workingColumnName.EndsWith("_input"))
                {
                    int i = workingColumnName.LastIndexOf("_input");
                    if (i > 0)
                    {
                        workingColumnName = workingColumnName.Substring(0, i);
                    }
                }
                if (workingColumnName.EndsWith("_metric"))
                {
                    int i = workingColumnName.LastIndexOf("_metric");
                    if (i > 0)
                    {
                        workingColumnName = workingColumnName.Substring(0, i);
                    }
                }
                if (workingLowerCaseColumnName.EndsWith("_attribute"))
                {
                    int i = workingLowerCaseColumnName.LastIndexOf("_attribute");
                    if (i > 0)
                    {
                        workingColumnName = workingColumnName.Substring(0, i);
                    }
                }
                // Every path from here returns workingColumnName. The kind and the long-name
                // lookups choose a branch but never change the stripped name that is returned.
                if (unitConversion != null)
                {
                    if (unitConversion.Kind == GlobalDefinitions.Kind.Input || unitConversion.Kind == GlobalDefinitions.Kind.CalibratedInput)
                    {
                        if (ApplicationSpace.Workspace.Project.TempInputLongNameLowerCaseColInfos.ContainsKey(workingColumnName.ToLower()))
                        {
                            return workingColumnName;
                        }
                        else
                        {
                            //problem arise from long name case change, for instance:  USA_CurrentYear_0_-1_2013_USD is led to: USA_CurrentYeaR_0_-1_2013_USD
                            //the problem is we don't know how user edit the column name, although we may assume the user just change the case of a part character, nothing we can do
                            return workingColumnName;
                        }
                    }
                    else if (unitConversion.Kind == GlobalDefinitions.Kind.Metric)
                    {
                        if (ApplicationSpace.Workspace.Project.TempOutputLongNameLowerCaseColInfos.ContainsKey(workingColumnName.ToLower()))
                        {
                            return workingColumnName;
                        }
                        else
                        {
                            //problem arise from long name case change, for instance:  USA_CurrentYear_0_-1_2013_USD is led to: USA_CurrentYeaR_0_-1_2013_USD
                            //the problem is we don't know how user edit the column name, although we may assume the user just change the case of a part character, nothing we can do
                            return workingColumnName;
                        }
                    }
                    else
                    {
                        if (ApplicationSpace.Workspace.Project.TempAttributeLongNameLowerCaseColInfos.ContainsKey(workingColumnName.ToLower()))
                        {
                            return workingColumnName;
                        }
                        else
                        {
                            return workingColumnName;
                        }
                    }
                }
                else// It could rise problems, in case the temporal column name there are remaining _mulitplier/_input/etc suffix
                {
                    return workingColumnName;
                }
            }
            else
            {
                if (ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName)
                    || ApplicationSpace.Workspace.Project.OutputLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName)
                    || ApplicationSpace.Workspace.Project.AttributeLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName))
                {
                    return workingColumnName;
                }
                //column is not longname                
                UnitConversion unitConversion = null; 
                // Same lookup as the temp branch, against the main mangled dictionary.
                if (ApplicationSpace.Workspace.Project.MangledColumnNameColInfos.ContainsKey(workingLowerCaseColumnName))//means column doesn't contain suffix
                {
                    unitConversion = ApplicationSpace.Workspace.Project.MangledColumnNameColInfos[workingLowerCaseColumnName].UnitConversion;
                }

                // In the main branch the suffix checks form one else-if chain, so at most one
                // suffix is removed. A name matching none of them and not ending in "_mulitplier"
                // throws. For example, "Cost_METRIC" throws, because the "_metric" test here is
                // case-sensitive. A "_mulitplier" name is returned with that suffix still on it.
                if (workingColumnName.EndsWith("_input"))
                {
                    int i = workingColumnName.LastIndexOf("_input");
                    if (i > 0)
                    {
                        workingColumnName = workingColumnName.Substring(0, i);
                    }
                }
                else if (workingColumnName.EndsWith("_metric"))
                {
                    int i = workingColumnName.LastIndexOf("_metric");
                    if (i > 0)
                    {
                        workingColumnName = workingColumnName.Substring(0, i);
                    }
                }
                else if (workingLowerCaseColumnName.EndsWith("_attribute"))
                {
                    int i = workingLowerCaseColumnName.LastIndexOf("_attribute");
                    if (i > 0)
                    {
                        workingColumnName = workingColumnName.Substring(0, i);
                    }
                }
                else if (!workingLowerCaseColumnName.EndsWith("_mulitplier"))
                {
                    throw new Exception("Invalid column name!");
                }

                // As in the temp branch, each path below returns the stripped name whatever the
                // kind or lookup result.
                if (unitConversion != null)
                {
                    if (unitConversion.Kind == GlobalDefinitions.Kind.Input || unitConversion.Kind == GlobalDefinitions.Kind.CalibratedInput)
                    {
                        if (ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos.ContainsKey(workingColumnName.ToLower()))
                        {
                            return workingColumnName;
                        }
                        else
                        {
                            //problem arise from long name case change, for instance:  USA_CurrentYear_0_-1_2013_USD is led to: USA_CurrentYeaR_0_-1_2013_USD
                            //the problem is we don't know how user edit the column name, although we may assume the user just change the case of a part character, nothing we can do
                            return workingColumnName;
                        }
                    }
                    else if (unitConversion.Kind == GlobalDefinitions.Kind.Metric)
                    {
                        if (ApplicationSpace.Workspace.Project.OutputLongNameLowerCaseColInfos.ContainsKey(workingColumnName.ToLower()))
                        {
                            return workingColumnName;
                        }
                        else
                        {
                            //problem arise from long name case change, for instance:  USA_CurrentYear_0_-1_2013_USD is led to: USA_CurrentYeaR_0_-1_2013_USD
                            //the problem is we don't know how user edit the column name, although we may assume the user just change the case of a part character, nothing we can do
                            return workingColumnName;
                        }
                    }
                    else
                    {
                        if (ApplicationSpace.Workspace.Project.AttributeLongNameLowerCaseColInfos.ContainsKey(workingColumnName.ToLower()))
                        {
                            return workingColumnName;
                        }
                        else
                        {
                            return workingColumnName;
                        }
                    }
                }
                else // It could rise problems, in case the temporal column name there are remaining _mulitplier/_input/etc suffix
                {
                    return workingColumnName;
                }
            }
        }

        /// <summary>
        /// Finds the ColumnInfo for a data-table column name, ignoring case, in the workspace
        /// project's main dictionaries. The mangled dictionary comes first, then input, output and
        /// attribute long names. If none matches, one suffix is stripped and the three long-name
        /// dictionaries are tried again. Null or empty input, or no match, gives null.
        /// </summary>
        public ColumnInfo GetColumnInfoByColumnName(string columnName)
        {
            if (String.IsNullOrEmpty(columnName))
            {
                return null;
            }
            string workingLowerCaseColumnName = columnName.ToLower();

            // A mangled entry wins over a long-name entry with the same lower-cased key.
            if (ApplicationSpace.Workspace.Project.MangledColumnNameColInfos.ContainsKey(workingLowerCaseColumnName))
            {
                return ApplicationSpace.Workspace.Project.MangledColumnNameColInfos[workingLowerCaseColumnName];
            }
            if (ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName))
            {
                return ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos[workingLowerCaseColumnName];
            }
            if (ApplicationSpace.Workspace.Project.OutputLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName))
            {
                return ApplicationSpace.Workspace.Project.OutputLongNameLowerCaseColInfos[workingLowerCaseColumnName];
            }
            if (ApplicationSpace.Workspace.Project.AttributeLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName))
            {
                return ApplicationSpace.Workspace.Project.AttributeLongNameLowerCaseColInfos[workingLowerCaseColumnName];
            }

            //column is not longname            
            if (workingLowerCaseColumnName.EndsWith("_input"))
            {
                int i = workingLowerCaseColumnName.LastIndexOf("_input");
                if (i > 0)
                {
                    workingLowerCaseColumnName = workingLowerCaseColumnName.Substring(0, i);
                }
            }
            else if (workingLowerCaseColumnName.EndsWith("_metric"))
            {
                int i = workingLowerCaseColumnName.LastIndexOf("_metric");
                if (i > 0)
                {
                    workingLowerCaseColumnName = workingLowerCaseColumnName.Substring(0, i);
                }
            }
            else if (workingLowerCaseColumnName.EndsWith("_attribute"))
            {
                int i = workingLowerCaseColumnName.LastIndexOf("_attribute");
                if (i > 0)
                {
                    workingLowerCaseColumnName = workingLowerCaseColumnName.Substring(0, i);
                }
            }

            // The retry probes input, then output, then attribute long names. If a stripped name
            // is in more than one dictionary, the first in that order is returned whatever suffix
            // was removed.
            if (ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName))
            {
                return ApplicationSpace.Workspace.Project.InputLongNameLowerCaseColInfos[workingLowerCaseColumnName];
            }
            else if (ApplicationSpace.Workspace.Project.OutputLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName))
            {
                return ApplicationSpace.Workspace.Project.OutputLongNameLowerCaseColInfos[workingLowerCaseColumnName];
            }
            else if (ApplicationSpace.Workspace.Project.AttributeLongNameLowerCaseColInfos.ContainsKey(workingLowerCaseColumnName))
            {
                return ApplicationSpace.Workspace.Project.AttributeLongNameLowerCaseColInfos[workingLowerCaseColumnName];
            }

            return null;
        }
    }
}
