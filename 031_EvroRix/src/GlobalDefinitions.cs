/*
 * Gathers shared option holders, enums, lookup tables and static helpers that work on DataTables,
 * grids, charts, XML, SpreadsheetGear ranges and registry paths. FilterConditions, Equation,
 * Correlation and RegressionEquation each write themselves to, and read themselves from, a
 * two-column Name/Value sheet built by CreateNameValueDataTable, and each can also load from XML;
 * FilterConditions additionally round-trips a JSON string. FilterConditions keys its conditions by
 * ParentItem (name plus value type) and maps each to a ChildItem of accepted names or bounds, so
 * the equality rules of those two classes drive every lookup. Many helpers read or change
 * application state held by ApplicationSpace, such as the selected and hidden columns, so their
 * results depend on what was set there first.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using System.Globalization;
using System.Xml;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Trendline;
using SpreadsheetGear;
using SpreadsheetGear.Data;
using SpreadsheetGear.Windows.Forms;
using Krypton.Toolkit;
using Microsoft.Win32;
using System.Reflection;
using Newtonsoft.Json.Linq;
using Color = System.Drawing.Color;

namespace EvroRix
{
    /// <summary>
    /// Acts only as a container: every member is static or a nested type, so instances carry no
    /// state.
    /// </summary>
    public class GlobalDefinitions
    {
        /// <summary>
        /// Walks the trendline library's valid types in their given order and keeps those whose
        /// entry in the application's TrendlineShowDict is true. A type with no entry counts as
        /// hidden, so an empty dictionary yields an empty list.
        /// </summary>
        public static List<TrendLineType> GetVisibleTrendlineTypes()
        {
            var visibleTrendlineTypes = new List<TrendLineType>();
            var validTypes = Trendline.Globals.GetValidTrendlineTypes();
            foreach(var validType in validTypes)
            {
                // ContainsKey is checked first so that a missing key is skipped instead of making
                // the indexer throw KeyNotFoundException.
                if(ApplicationSpace.ApplicationOptions.TrendlineShowDict.ContainsKey(validType) &&
                    ApplicationSpace.ApplicationOptions.TrendlineShowDict[validType])
                    visibleTrendlineTypes.Add(validType);
            }
            return visibleTrendlineTypes;
        }

        /// <summary>
        /// Parsed from an HTML hex string once, when the class is first used; because it is a
        /// public mutable static, a caller that reassigns it changes the color that every later
        /// reader sees.
        /// </summary>
        public static Color ControlDefaultBackColor = ColorTranslator.FromHtml("#BBCEE6");
        /// <summary>
        /// Default set of tag names, held in a mutable List, so entries added at run time are
        /// visible to every caller.
        /// </summary>
        public static List<string> AvailableTags = new List<string> { "Hardware", "Instruments", "Apparatus", "Software", "E-Commerce", "Business", "Aerospace", "Defense", "Information Technology", "Software Applications" };
        public static bool NEWFEATURE = false;

        /// <summary>
        /// Supplies the year bounds 1900 and 2200 through read-only static properties;
        /// SpreadSheetGearCellInfo quotes them in its InvalidEBY suggested-fix text.
        /// </summary>
        public class ValidEBY
        {
            private static int m_min = 1900;
            private static int m_max = 2200;

            public static int Min { get { return m_min; } }
            public static int Max { get { return m_max; } }
        }

        public static int INVALID_SOFTWARELANGUAGE_ID = -1;
        public static int DEFAULT_SOFTWARELANGUAGE_ID = 0;

        /// <summary>
        /// Display text for each ValidationAction. None maps to an empty string, so a caller that
        /// shows the label for None shows nothing.
        /// </summary>
        public static Dictionary<ValidationAction, string> ValidationActionString = new Dictionary<ValidationAction, string> 
        {
            { ValidationAction.None, "" },
            { ValidationAction.FixHeaders, "Fix Headers" },
            { ValidationAction.FixData, "Fix Data" },
            { ValidationAction.Normalize, "Normalize All" },
            { ValidationAction.Save, "Save" },
            { ValidationAction.OK, "OK" }
        };

        /// <summary>
        /// Display text for each FindingMethodEnum member. Every member of the enum has an entry,
        /// so indexing with any defined value succeeds.
        /// </summary>
        public static Dictionary<FindingMethodEnum, string> FindingMethodDict = new Dictionary<FindingMethodEnum, string>
        {
            { FindingMethodEnum.Data, "Data" },
            { FindingMethodEnum.Distribution, "Distribution" },
            { FindingMethodEnum.CurveFit, "Curve Fit" },
            { FindingMethodEnum.MultiCurveFit, "MultiCurve Fit" },
            { FindingMethodEnum.RegressionEquation, "Regression Equation" }
        };

        public static HashSet<int> SupportedCountryCodeHashSet = new HashSet<int> { 1033, 33801, 2052 };
        /// <summary>
        /// Default priority names. FilterConditions.SetDefault copies them into each instance's
        /// priority list, and PriorityText reports the ones that have no matching Text condition.
        /// </summary>
        public static List<string> PriorityNameList = new List<string> { "Classification", "Source Reference", "Type"};

        /// <summary>
        /// Key type for FilterConditions.Conditions. Identity is the pair Name plus ValueType,
        /// which both Equals and GetHashCode use, so two separately built items with the same pair
        /// find the same dictionary entry.
        /// </summary>
        public class ParentItem
        {
            public string Name;
            public int ValueType;

            /// <summary>
            /// Returns a new item with the same Name and ValueType, so copied condition sets do not
            /// share key objects.
            /// </summary>
            public ParentItem Copy()
            {
                ParentItem newParentItem = new ParentItem();
                newParentItem.Name = this.Name;
                newParentItem.ValueType = this.ValueType;
                return newParentItem;
            }

            public override bool Equals(object obj)
            {
                // The 'as' cast gives null both for a null argument and for an object of another
                // type, so both cases come out as not equal.
                ParentItem a = obj as ParentItem;
                if (a == null)
                    return false;

                if (this.Name == a.Name && this.ValueType == a.ValueType)
                    return true;

                return false;
            }

            public override int GetHashCode()
            {
                // XORs the string hash with the int hash. Name must be set before the item is
                // hashed or used as a dictionary key, because a null Name throws here.
                return this.Name.GetHashCode() ^ this.ValueType.GetHashCode();
            }

        }

        /// <summary>
        /// Value half of a filter condition: a list of accepted names for text properties, plus
        /// optional numeric bounds (Min/Max) and date bounds (StartDate/EndDate), where null means
        /// that bound is not set.
        /// </summary>
        public class ChildItem
        {
            public List<string> NameList = new List<string>();
            public double? Min;
            public double? Max;

            public DateTime? StartDate;
            public DateTime? EndDate;

            /// <summary>
            /// The name strings are copied into the new instance's own list, so later additions or
            /// removals on either list do not affect the other.
            /// </summary>
            public ChildItem Copy()
            {
                ChildItem newChildItem = new ChildItem();
                newChildItem.NameList.AddRange(this.NameList);
                newChildItem.Min = this.Min;
                newChildItem.Max = this.Max;
                newChildItem.StartDate = this.StartDate;
                newChildItem.EndDate = this.EndDate;
                return newChildItem;
            }

            /// <summary>
            /// Equal when all four nullable bounds match and NameList holds the same strings in the
            /// same order. Two nulls count as equal under lifted comparison, and ['a','b'] differs
            /// from ['b','a'].
            /// </summary>
            public override bool Equals(object obj)
            {
                if (obj == null)
                    return false;

                if (!(obj is ChildItem))
                    return false;

                ChildItem a = (ChildItem)obj;

                if (this.Min != a.Min)
                    return false;

                if (this.Max != a.Max)
                    return false;

                if (this.StartDate != a.StartDate)
                    return false;

                if (this.EndDate != a.EndDate)
                    return false;

                if (!GlobalDefinitions.CompareStringLists(this.NameList, a.NameList))
                    return false;

                return true;
            }

            public override int GetHashCode()
            {
                int minHash = Min == null ? 0 : Min.GetHashCode();
                int maxHash = Max == null ? 0 : Max.GetHashCode();
                int startDateHash = StartDate == null ? 0 : StartDate.GetHashCode();
                int endDateHash = EndDate == null ? 0 : EndDate.GetHashCode();
                return minHash ^ maxHash ^ startDateHash ^ endDateHash ^ this.NameList.GetHashCode();
            }
        }

        /// <summary>
        /// Holds the complete filter state: search strings, the condition dictionary, the priority
        /// list and display flags. The state can be loaded from or saved to a Name/Value worksheet
        /// and XML text, and converted to and from a JSON string. Every load path resets to
        /// defaults first except FromXMLString and FromSearchString, which lay the parsed XML over
        /// the current state.
        /// </summary>
        public class FilterConditions
        {
            private bool m_hideEmptyColumns = false;
            private List<string> m_searchStringList = new List<string>();
            private bool m_propertiesFromDataGrid = false;
            private string m_selectedCategory = string.Empty;
            private string m_categoryValues = string.Empty;
            /// <summary>
            /// Keys are matched by value, not by reference, through ParentItem's Equals and
            /// GetHashCode. Changing a key's Name or ValueType while it is in the dictionary makes
            /// later lookups miss it.
            /// </summary>
            private Dictionary<ParentItem, ChildItem> m_conditions = new Dictionary<ParentItem, ChildItem>();
            private List<string> m_priority = new List<string>();
            /// <summary>
            /// Starts as true and is not touched by SetDefault, so it survives a reset. Only Copy
            /// and the Excel and XML loaders set it.
            /// </summary>
            private bool m_typeGrouping = true;

            /// <summary>
            /// Calls SetDefault, so a new instance starts with the default priority list already
            /// filled.
            /// </summary>
            public FilterConditions()
            {
                SetDefault();
            }

            public bool HideEmptyColumn
            {
                get { return m_hideEmptyColumns; }
                set { m_hideEmptyColumns = value; }
            }

            public List<string> SearchStringList
            {
                get { return m_searchStringList; }
                set { m_searchStringList = value; }
            }

            public Dictionary<ParentItem, ChildItem> Conditions
            {
                get { return m_conditions; }
                set { m_conditions = value; }
            }

            public bool PropertiesFromDataGrid
            {
                get { return m_propertiesFromDataGrid; }
                set { m_propertiesFromDataGrid = value; }
            }

            public string SelectedCategory
            {
                get { return m_selectedCategory; }
                set { m_selectedCategory = value; }
            }

            public string CategoryValues
            {
                get { return m_categoryValues; }
                set { m_categoryValues = value; }
            }

            /// <summary>
            /// The property is read-only, but callers change the list's contents directly; Copy,
            /// for example, calls Clear and AddRange on it.
            /// </summary>
            public List<string> PriorityList
            {
                get { return m_priority; }
            }

            /// <summary>
            /// Builds a comma-separated list of the priority names that have no Text-typed
            /// condition, with two single quotes on each side of every name. With the default
            /// priorities and a Text condition on 'Type', the result is ''Classification'',''Source
            /// Reference''. The lookup needs DataTypes to contain a 'Text' short name.
            /// </summary>
            public string PriorityText
            {
                get
                {
                    if (m_priority.Count == 0)
                        return "";

                    var priorityText = "";
                    for(int i = 0; i < m_priority.Count; i++)
                    {
                        var priority = m_priority[i];
                        var parentItem = new ParentItem();
                        parentItem.Name = priority;
                        // The probe key must match a stored key on both Name and ValueType. A
                        // condition on the same name with a non-Text value type therefore does not
                        // suppress that name.
                        parentItem.ValueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Text"];
                        if (!m_conditions.Keys.Contains(parentItem))
                            priorityText += "''" + priority + "'',";
                    }
                    // Drops the final comma the loop appended. When every priority already has a
                    // condition, the text stays empty.
                    if (priorityText.Length > 0)
                        priorityText = priorityText.Substring(0, priorityText.Length - 1);
                    return priorityText;
                }
            }

            public bool TypeGrouping
            {
                get { return m_typeGrouping;  }
            }

            /// <summary>
            /// Ignores null, empty and whitespace-only input as well as exact, case-sensitive
            /// duplicates, so the list holds unique non-blank entries in the order they were added.
            /// </summary>
            public void AddSearchString(string searchString)
            {
                if (string.IsNullOrEmpty(searchString) || (string.IsNullOrWhiteSpace(searchString)))
                    return;

                if (m_searchStringList.Contains(searchString))
                    return;

                m_searchStringList.Add(searchString);
            }

            /// <summary>
            /// Resets everything except TypeGrouping and refills the priorities from
            /// PriorityNameList. The current collection objects are cleared in place rather than
            /// replaced, so references obtained earlier from the properties see the reset.
            /// </summary>
            public void SetDefault()
            {
                m_hideEmptyColumns = false;
                m_searchStringList.Clear();
                m_propertiesFromDataGrid = false;
                m_selectedCategory = string.Empty;
                m_categoryValues = string.Empty;
                m_conditions.Clear();
                m_priority.Clear();
                m_priority.AddRange(PriorityNameList);
            }

            public FilterConditions Copy()
            {
                // The new instance starts from SetDefault. Its default priorities are cleared
                // below before copying, and TypeGrouping is copied from this instance.
                FilterConditions newConditions = new FilterConditions();
                newConditions.HideEmptyColumn = this.m_hideEmptyColumns;
                newConditions.m_typeGrouping = this.m_typeGrouping;
                newConditions.SearchStringList.Clear();
                newConditions.SearchStringList.AddRange(this.m_searchStringList);
                newConditions.PropertiesFromDataGrid = this.m_propertiesFromDataGrid;
                newConditions.SelectedCategory = this.m_selectedCategory;
                newConditions.CategoryValues = this.m_categoryValues;
                // Each key and each value is cloned, so editing a ChildItem in the copy does not
                // change this instance.
                foreach (KeyValuePair<ParentItem, ChildItem> pair in m_conditions)
                {
                    ParentItem key = pair.Key.Copy();
                    ChildItem value = pair.Value.Copy();
                    newConditions.Conditions.Add(key, value);
                }
                newConditions.PriorityList.Clear();
                newConditions.PriorityList.AddRange(this.m_priority);
                return newConditions;
            }

            /// <summary>
            /// Only conditions and search strings count. Priorities, category text and flags are
            /// ignored, so an instance fresh from SetDefault is empty.
            /// </summary>
            public bool IsEmptyCondition()
            {
                if (m_conditions.Count == 0 && m_searchStringList.Count == 0)
                    return true;

                return false;
            }
            #region Import/Export Excel
            /// <summary>
            /// Writes one Name/Value row per setting into a table from CreateNameValueDataTable and
            /// pastes it at the range. A setting with several values repeats its name once per
            /// item. Each condition is written as Parent.Name, Parent.ValueType, its child names,
            /// then any bounds that are set; FromExcelWorksheet relies on this grouping and starts
            /// a new condition when Parent.Name changes.
            /// </summary>
            public void ToExcelWorksheet(IRange range)
            {
                if (range == null)
                    return;

                DataTable dt = CreateNameValueDataTable();
                dt.Rows.Add("HideEmptyColumns", m_hideEmptyColumns.ToString());
                foreach (string searchString in m_searchStringList)
                    dt.Rows.Add("SearchString", searchString);
                dt.Rows.Add("PropertiesFromDataGrid", m_propertiesFromDataGrid.ToString());
                dt.Rows.Add("CategoryValues", m_categoryValues);
                foreach (KeyValuePair<ParentItem, ChildItem> pair in m_conditions)
                {
                    dt.Rows.Add("Condition.Parent.Name", pair.Key.Name);
                    dt.Rows.Add("Condition.Parent.ValueType", pair.Key.ValueType.ToString());
                    foreach (string childName in pair.Value.NameList)
                        dt.Rows.Add("Condition.Child.Name", childName);
                    if (pair.Value.Min.HasValue)
                        dt.Rows.Add("Condition.Min", ConvertNullableDoubleToString(pair.Value.Min, "R", CultureInfo.InvariantCulture));
                    if (pair.Value.Max.HasValue)
                        dt.Rows.Add("Condition.Max", ConvertNullableDoubleToString(pair.Value.Max, "R", CultureInfo.InvariantCulture));
                    if (pair.Value.StartDate.HasValue)
                    {
                        // The "d" pattern of the invariant culture writes dates as month/day/year
                        // text.
                        dt.Rows.Add("Condition.StartDate", ConvertNullableDateTimeToString(pair.Value.StartDate, CultureInfo.InvariantCulture));
                    }
                    if (pair.Value.EndDate.HasValue)
                    {
                        dt.Rows.Add("Condition.EndDate", ConvertNullableDateTimeToString(pair.Value.EndDate, CultureInfo.InvariantCulture));
                    }
                }
                foreach (string priority in m_priority)
                    dt.Rows.Add("Priority", priority);
                dt.Rows.Add("TypeGrouping", m_typeGrouping.ToString());
                // SetDataFlags.None writes the column names as a header row above the data rows.
                range.CopyFromDataTable(dt, SetDataFlags.None);
            }

            /// <summary>
            /// Loads from a Name/Value range, reading each cell's formatted text. It returns
            /// without any change when the range, the data set, or either the Name or Value column
            /// is missing; otherwise it resets to defaults and rebuilds. Rows with an empty Value
            /// are skipped entirely.
            /// </summary>
            public void FromExcelWorksheet(IRange range)
            {
                if (range == null)
                    return;

                // FormattedText delivers each cell as its displayed text, so the Convert calls
                // below parse strings in the current culture.
                DataSet ds = range.GetDataSet(GetDataFlags.FormattedText);
                if (ds == null || ds.Tables.Count == 0)
                    return;

                DataTable dt = ds.Tables[0];
                if (dt == null)
                    return;

                if (dt.Columns.IndexOf("Name") < 0 || dt.Columns.IndexOf("Value") < 0)
                    return;

                SetDefault();
                // These two hold the condition being assembled across rows. The pair is flushed
                // into m_conditions when a Parent.Name with a different name arrives, and once
                // more after the loop.
                ParentItem newParentItem = null;
                ChildItem newChildItem = null;
                foreach (DataRow dr in dt.Rows)
                {
                    string name = dr["Name"].ToString();
                    object value = dr["Value"];

                    if (value == null || value.ToString().Length == 0)
                        continue;

                    if (name == "HideEmptyColumns")
                        m_hideEmptyColumns = Convert.ToBoolean(value);
                    else if (name == "SearchString")
                        m_searchStringList.Add(value.ToString());
                    else if (name == "PropertiesFromDataGrid")
                        m_propertiesFromDataGrid = Convert.ToBoolean(value);
                    else if (name == "CategoryValues")
                        m_categoryValues = value.ToString();
                    else if (name == "Priority")
                        m_priority.Add(value.ToString());
                    else if (name == "TypeGrouping")
                        m_typeGrouping = Convert.ToBoolean(value);
                    else if (name == "Condition.Parent.Name")
                    {
                        // Trace: the rows Parent.Name=Cost, Parent.ValueType=5, Condition.Min=10,
                        // Parent.Name=Kind, Parent.ValueType=8, Child.Name=Input store
                        // (Cost,5)->{Min 10} when Kind arrives, and (Kind,8)->{Input} after the
                        // loop. A repeated Parent.Name with the same name keeps filling the
                        // pending pair instead of starting a new one.
                        if (newParentItem != null && newParentItem.Name != value.ToString())
                        {
                            m_conditions.Add(newParentItem.Copy(), newChildItem.Copy());
                            newParentItem = null;
                            newChildItem = null;
                        }
                        if (newParentItem == null)
                            newParentItem = new ParentItem();
                        ColumnInfo ci = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(value.ToString());
                        newParentItem.Name = ci.Name;
                    }
                    else if (name == "Condition.Parent.ValueType")
                        newParentItem.ValueType = Convert.ToInt32(value);
                    else if (name == "Condition.Child.Name")
                    {
                        // Child rows create the pending ChildItem on first use, so names and
                        // bounds can follow their parent rows in any order.
                        if (newChildItem == null)
                            newChildItem = new ChildItem();
                        ColumnInfo ci = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(value.ToString());
                        newChildItem.NameList.Add(ci.Name);
                    }
                    else if (name == "Condition.Min")
                    {
                        if (newChildItem == null)
                            newChildItem = new ChildItem();
                        newChildItem.Min = Convert.ToDouble(value);
                    }
                    else if (name == "Condition.Max")
                    {
                        if (newChildItem == null)
                            newChildItem = new ChildItem();
                        newChildItem.Max = Convert.ToDouble(value);
                    }
                    else if (name == "Condition.StartDate")
                    {
                        if (newChildItem == null)
                            newChildItem = new ChildItem();
                        newChildItem.StartDate = Convert.ToDateTime(value);
                    }
                    else if (name == "Condition.EndDate")
                    {
                        if (newChildItem == null)
                            newChildItem = new ChildItem();
                        newChildItem.EndDate = Convert.ToDateTime(value);
                    }
                }
                // The last condition has no following Parent.Name to flush it, so it is added here
                // when both halves exist.
                if (newParentItem != null && newChildItem != null)
                    m_conditions.Add(newParentItem.Copy(), newChildItem.Copy());
            }

            /// <summary>
            /// Opens the workbook and loads from it only when its active sheet is named
            /// FilterConditions. An empty or nonexistent path, or a different active sheet, leaves
            /// the instance unchanged; the workbook is closed on both the rejected and the accepted
            /// path.
            /// </summary>
            public void FromExcelFile(string excelFilePath)
            {
                if (string.IsNullOrEmpty(excelFilePath))
                    return;

                if (!File.Exists(excelFilePath))
                    return;

                IWorkbook wb = Factory.GetWorkbook(excelFilePath);
                IWorksheet ws = wb.ActiveWorksheet;
                if (ws.Name != "FilterConditions")
                {
                    wb.Close();
                    return;
                }
                SetDefault();
                FromExcelWorksheet(ws.UsedRange);
                wb.Close();
            }

            #endregion
            #region Import/Export XML
            /// <summary>
            /// Reads a file whose FilterConditions root holds the FilterCondition document as text,
            /// and hands that text to FromXMLString. The reset runs before the existence check, so
            /// a nonexistent path leaves defaults, while an empty path leaves the instance
            /// untouched.
            /// </summary>
            public void FromXMLFile(string xmlFilePath)
            {
                if (string.IsNullOrEmpty(xmlFilePath))
                    return;

                SetDefault();
                if (!File.Exists(xmlFilePath))
                    return;

                XmlDocument doc = new XmlDocument();
                // With no resolver set, XmlDocument does not fetch external resources, such as
                // DTDs, that the file refers to.
                doc.XmlResolver = null;
                doc.Load(xmlFilePath);
                // The "." path takes the inner text of the root itself. If the root is absent the
                // text is empty, and FromXMLString then returns without doing anything.
                string tempString = GetNodeTextValueFromPath(doc.SelectSingleNode("/FilterConditions"), ".");
                FromXMLString(tempString);
            }

            /// <summary>
            /// Parses FilterCondition XML text and lays it over the current state without resetting
            /// first. Parse and load errors are shown in a message box instead of being thrown, and
            /// the finally block deletes the temporary file whether or not loading succeeded.
            /// </summary>
            public void FromXMLString(string xmlString)
            {
                if (string.IsNullOrEmpty(xmlString))
                    return;

                string tempFilePath = "";

                try
                {
                    // Turns entity-escaped angle brackets back into characters, so markup that was
                    // stored as escaped text can be parsed.
                    xmlString = xmlString.Replace("&lt;", "<").Replace("&gt;", ">");
                    tempFilePath = GetTempPath() + "tempFilterCondition.xml";
                    XmlDocument doc = new XmlDocument();
                    doc.XmlResolver = null;
                    doc.LoadXml(xmlString);
                    // The parsed document is saved under a fixed name in the user's temp folder
                    // and then loaded back from that file before its nodes are read.
                    doc.Save(tempFilePath);
                    doc.Load(tempFilePath);
                    // The expected root element is FilterCondition, singular. A document with any
                    // other root gives null here, and FromXmlNode then returns without changes.
                    XmlNode rootNode = doc.SelectSingleNode("FilterCondition");
                    FromXmlNode(rootNode);
                }
                catch (Exception ex)
                {
                    ApplicationSpace.EvroRixMessageBox.Show(ex.Message, "FilterConditions From String Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    if (File.Exists(tempFilePath))
                        File.Delete(tempFilePath);
                }
            }

            /// <summary>
            /// The scalar settings are always overwritten and become false or empty when their
            /// element is missing. The search string, condition and priority lists are replaced
            /// only when their container element exists; otherwise they keep their current
            /// contents.
            /// </summary>
            public void FromXmlNode(XmlNode rootNode)
            {
                if (rootNode == null)
                    return;

                m_hideEmptyColumns = GetNodeBooleanValueFromPath(rootNode, "./HideEmptyColumns");
                XmlNode tempNode = rootNode.SelectSingleNode("./SearchStrings");
                if (tempNode != null)
                    FillSearchStrings(tempNode);
                m_propertiesFromDataGrid = GetNodeBooleanValueFromPath(rootNode, "./PropertiesFromDataGrid");
                m_selectedCategory = GetNodeTextValueFromPath(rootNode, "./SelectedCategory");
                m_categoryValues = GetNodeTextValueFromPath(rootNode, "./CategoryValues");
                tempNode = rootNode.SelectSingleNode("./Conditions");
                if (tempNode != null)
                    FillConditions(tempNode);

                tempNode = rootNode.SelectSingleNode("./Priorities");
                if (tempNode != null)
                    FillPriorities(tempNode);

                m_typeGrouping = GetNodeBooleanValueFromPath(rootNode, "./TypeGrouping");
            }

            /// <summary>
            /// Replaces the list with the inner text of each SearchString child in document order.
            /// Unlike AddSearchString, it keeps duplicates and blank entries.
            /// </summary>
            private void FillSearchStrings(XmlNode searchStringsNode)
            {
                m_searchStringList.Clear();
                XmlNodeList nodeList = searchStringsNode.SelectNodes("./SearchString");
                if (nodeList == null)
                    return;

                foreach (XmlNode searchNode in nodeList)
                    m_searchStringList.Add(searchNode.InnerText);
            }

            /// <summary>
            /// Rebuilds m_conditions from the Condition elements. A condition without a Parent or a
            /// Child element is skipped, and a missing ValueType reads as 0. A second condition
            /// with the same Name and ValueType makes Dictionary.Add throw, and FromXMLString
            /// catches that and shows it.
            /// </summary>
            private void FillConditions(XmlNode conditionsNode)
            {
                m_conditions.Clear();
                XmlNodeList nodeList = conditionsNode.SelectNodes("./Condition");
                if (nodeList == null)
                    return;

                foreach (XmlNode condition in nodeList)
                {
                    ParentItem parentItem = null;
                    ChildItem childItem = null;

                    XmlNode tempNode = condition.SelectSingleNode("./Parent");
                    if (tempNode != null)
                    {
                        parentItem = new ParentItem();
                        parentItem.Name = GetNodeTextValueFromPath(tempNode, "./Name");
                        parentItem.ValueType = GetNodeIntValueFromPath(tempNode, "./ValueType");
                    }
                    if (parentItem == null)
                        continue;

                    XmlNode childNode = condition.SelectSingleNode("./Child");
                    if (childNode == null)
                        continue;

                    childItem = new ChildItem();
                    XmlNodeList nameNodes = childNode.SelectNodes("./NameList/Name");
                    if (nameNodes != null)
                    {
                        foreach (XmlNode node in nameNodes)
                            childItem.NameList.Add(node.InnerText);
                    }
                    
                    // Missing or unparsable bound elements become null through the converters,
                    // meaning no bound. Numbers and dates are parsed with the invariant culture.
                    childItem.Min = ConvertStringToNullableDouble(GetNodeTextValueFromPath(childNode, "./Min"), CultureInfo.InvariantCulture);
                    childItem.Max = ConvertStringToNullableDouble(GetNodeTextValueFromPath(childNode, "./Max"), CultureInfo.InvariantCulture);
                    childItem.StartDate = ConvertStringToNullableDateTime(GetNodeTextValueFromPath(childNode, "./StartDate"), CultureInfo.InvariantCulture);
                    childItem.EndDate = ConvertStringToNullableDateTime(GetNodeTextValueFromPath(childNode, "./EndDate"), CultureInfo.InvariantCulture);
                    m_conditions.Add(parentItem, childItem);
                }
            }

            /// <summary>
            /// Replaces the default priorities with the document's Priority elements, in order; it
            /// does not add to them.
            /// </summary>
            private void FillPriorities(XmlNode prioritiesNode)
            {
                m_priority.Clear();
                XmlNodeList nodeList = prioritiesNode.SelectNodes("./Priority");
                foreach (XmlNode priorityNode in nodeList)
                    m_priority.Add(priorityNode.InnerText);
            }
            #endregion

            /// <summary>
            /// Identical to FromXMLString, so search text in this form is FilterCondition XML and
            /// is laid over the current state.
            /// </summary>
            public void FromSearchString(string inString)
            {
                FromXMLString(inString);
            }

            /// <summary>
            /// Loads from the JSON form that ToDatabaseString produces. It resets first, so blank
            /// input leaves the defaults. Each entry of the conditions array adds to the ChildItem
            /// for its name and value type, and entries with the same pair merge:
            /// ('Mass','&lt;=',20) and ('Mass','&gt;=',10) of a Double type give one condition with
            /// Min 10 and Max 20.
            /// </summary>
            public void FromDatabaseString(string databaseString)
            {
                SetDefault();
                if (string.IsNullOrWhiteSpace(databaseString))
                    return;

                JObject o = JObject.Parse(databaseString);
                foreach (var condition in o["conditions"])
                {
                    ParentItem newParentItem = new ParentItem();
                    ColumnInfo ci = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(condition["name"].ToString());
                    newParentItem.Name = ci.Name;
                    string typeName = condition["type"].ToString();
                    // The type short name must exist in the data types dictionary; otherwise the
                    // indexer throws KeyNotFoundException out of this method.
                    newParentItem.ValueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict[typeName];
                    ChildItem newChildItem = null;
                    // Looking up the existing ChildItem lets several JSON entries for one property
                    // build up a single condition. A new pair is added to the dictionary only
                    // after its name or bound has been applied.
                    if (m_conditions.ContainsKey(newParentItem))
                        newChildItem = m_conditions[newParentItem];
                    else
                        newChildItem = new ChildItem();
                    // The intrinsic type decides how the value is used. Text values are appended
                    // to the name list, numeric and date values become bounds chosen by the
                    // operator, and a numeric or date entry with a null value adds nothing.
                    IntrinsicTypeEnum type = ApplicationSpace.Workspace.DataTypes.ValueTypeToIntrinsicTypeDict[newParentItem.ValueType];
                    if (type == IntrinsicTypeEnum.String)
                        newChildItem.NameList.Add(condition["value"].ToString());
                    else if ((type == IntrinsicTypeEnum.Double || type == IntrinsicTypeEnum.Long) && condition["value"].Type != JTokenType.Null)
                    {
                        // An operator containing ">" sets the lower bound and one containing "<"
                        // sets the upper bound. Because ">" is tested first, ">=" and ">" both map
                        // to Min.
                        if (condition["operator"].ToString().Contains(">"))
                            newChildItem.Min = Convert.ToDouble(condition["value"]);
                        else if (condition["operator"].ToString().Contains("<"))
                            newChildItem.Max = Convert.ToDouble(condition["value"]);
                    }
                    else if (type == IntrinsicTypeEnum.Date && condition["value"].Type != JTokenType.Null)
                    {
                        if (condition["operator"].ToString().Contains(">"))
                            newChildItem.StartDate = Convert.ToDateTime(condition["value"]);
                        else if (condition["operator"].ToString().Contains("<"))
                            newChildItem.EndDate = Convert.ToDateTime(condition["value"]);
                    }
                    if (!m_conditions.ContainsKey(newParentItem))
                        m_conditions.Add(newParentItem, newChildItem);
                }
            }

            /// <summary>
            /// Serializes to JSON of the form
            /// {"keywords":[{keyword,logic}],"conditions":[{name,type,operator,value,logic}]}, with
            /// every logic set to AND. Property names go through GetAdjustedColumnNameWithUNCInfo
            /// and type names through IntrinsicTypeToNameDict. An intrinsic type other than String,
            /// Double, Long or Date throws, so one unsupported condition fails the whole call.
            /// </summary>
            public string ToDatabaseString()
            {
                var keywordArray = new JArray();
                foreach (var keyword in m_searchStringList)
                {
                    JProperty keywordProperty = new JProperty("keyword", keyword);
                    JProperty keywordLogic = new JProperty("logic", "AND");
                    JObject keywodObject = new JObject();
                    keywodObject.Add(keywordProperty);
                    keywodObject.Add(keywordLogic);
                    keywordArray.Add(keywodObject);
                }
                JProperty keywordsProperty = new JProperty("keywords", keywordArray);

                JArray conditionsArray = new JArray();
                foreach(var condition in m_conditions)
                {
                    var property = condition.Key;
                    var value = condition.Value;
                    IntrinsicTypeEnum type = ApplicationSpace.Workspace.DataTypes.ValueTypeToIntrinsicTypeDict[property.ValueType];
                    string origName = ApplicationSpace.Workspace.GetAdjustedColumnNameWithUNCInfo(property.Name, false);
                    JProperty nameProperty = new JProperty("name", origName);
                    JProperty typeProperty = new JProperty("type", ApplicationSpace.Workspace.DataTypes.IntrinsicTypeToNameDict[type]);

                    // A text condition becomes one '=' entry per accepted name, so a condition
                    // with an empty name list adds no entries.
                    if (type == IntrinsicTypeEnum.String)
                    {
                        JProperty operatorProperty = new JProperty("operator", "=");
                        foreach(var name in value.NameList)
                        {
                            string origValue = ApplicationSpace.Workspace.GetAdjustedColumnNameWithUNCInfo(name, false);
                            JProperty valueProperty = new JProperty("value", origValue);
                            JProperty logicProperty = new JProperty("logic", "AND");
                            JObject propertyElement = new JObject();
                            propertyElement.Add(nameProperty);
                            propertyElement.Add(typeProperty);
                            propertyElement.Add(operatorProperty);
                            propertyElement.Add(valueProperty);
                            propertyElement.Add(logicProperty);
                            conditionsArray.Add(propertyElement);
                        }
                    }
                    else if (type == IntrinsicTypeEnum.Double || type == IntrinsicTypeEnum.Long || type == IntrinsicTypeEnum.Date)
                    {
                        // A numeric condition always yields two entries, '<=' with Max and '>='
                        // with Min, even when a bound is null; a null bound is written as a JSON
                        // null. FromDatabaseString maps '<=' back to Max and '>=' to Min and skips
                        // null values, so Min 10 with no Max comes back as Min 10 with no Max.
                        JProperty maxOperatorProperty = new JProperty("operator", "<=");
                        JProperty maxValueProperty = new JProperty("value", value.Max);
                        JProperty maxLogicProperty = new JProperty("logic", "AND");
                        JObject maxPropertyElement = new JObject();
                        maxPropertyElement.Add(nameProperty);
                        maxPropertyElement.Add(typeProperty);
                        maxPropertyElement.Add(maxOperatorProperty);
                        maxPropertyElement.Add(maxValueProperty);
                        maxPropertyElement.Add(maxLogicProperty);

                        JProperty minOperatorProperty = new JProperty("operator", ">=");
                        JProperty minValueProperty = new JProperty("value", value.Min);
                        JProperty minLogicProperty = new JProperty("logic", "AND");
                        JObject minPropertyElement = new JObject();
                        minPropertyElement.Add(nameProperty);
                        minPropertyElement.Add(typeProperty);
                        minPropertyElement.Add(minOperatorProperty);
                        minPropertyElement.Add(minValueProperty);
                        minPropertyElement.Add(minLogicProperty);
                        // Max is added before Min, so each numeric condition appears in the array
                        // as its upper bound followed by its lower bound.
                        conditionsArray.Add(maxPropertyElement);
                        conditionsArray.Add(minPropertyElement);
                    }
                    else
                        throw new Exception(string.Format("Invalid type for filter condtions: {0}", type));
                    
                }

                JProperty conditionsProperty = new JProperty("conditions", conditionsArray);
                JObject root = new JObject(keywordsProperty, conditionsProperty);
                return root.ToString();
            }

            /// <summary>
            /// Compares the flags and strings, both string lists in order, and the conditions by
            /// key lookup plus ChildItem equality. The order of the conditions does not matter,
            /// because keys are matched by lookup; the order within lists does.
            /// </summary>
            public override bool Equals(object obj)
            {
                if (obj == null)
                    return false;

                if (!(obj is FilterConditions))
                    return false;

                FilterConditions a = (FilterConditions)obj;

                if (this.HideEmptyColumn != a.HideEmptyColumn)
                    return false;

                if (this.PropertiesFromDataGrid != a.PropertiesFromDataGrid)
                    return false;

                if (this.SelectedCategory != a.SelectedCategory)
                    return false;

                if (this.CategoryValues != a.CategoryValues)
                    return false;

                if (this.TypeGrouping != a.TypeGrouping)
                    return false;

                if (!GlobalDefinitions.CompareStringLists(this.SearchStringList, a.SearchStringList))
                    return false;

                if (!GlobalDefinitions.CompareStringLists(this.PriorityList, a.PriorityList))
                    return false;

                if (this.Conditions.Count != a.Conditions.Count)
                    return false;

                foreach (var key in this.Conditions.Keys)
                {
                    if (!a.Conditions.ContainsKey(key))
                        return false;

                    if (!this.Conditions[key].Equals(a.Conditions[key]))
                        return false;
                }

                foreach (var key in a.Conditions.Keys)
                {
                    if (!this.Conditions.ContainsKey(key))
                        return false;
                }

                return true;
            }

            public override int GetHashCode()
            {
                return this.HideEmptyColumn.GetHashCode() ^ this.PropertiesFromDataGrid.GetHashCode() ^ this.SelectedCategory.GetHashCode() ^
                    this.CategoryValues.GetHashCode() ^ this.TypeGrouping.GetHashCode() ^ this.SearchStringList.GetHashCode() ^
                    this.Conditions.GetHashCode() ^ this.PriorityList.GetHashCode();
            }
        }

        /// <summary>
        /// Stores a fitted equation: a dependent name, independent names, a type string,
        /// coefficients, and a Form template whose {coefN} placeholders GetFullForm fills in. The
        /// constructor sets every member to an empty string or empty list, which is the state
        /// IsEmpty tests for.
        /// </summary>
        public class Equation
        {
            public string Dependent { get; set; }
            public List<string> IndependentList { get; set; }
            public string Type { get; set; }
            public List<double> Coefficients { get; set; }
            public string Form { get; set; }

            public Equation()
            {
                Dependent = "";
                IndependentList = new List<string>();
                Type = "";
                Coefficients = new List<double>();
                Form = "";
            }

            /// <summary>
            /// Empties the lists in place rather than replacing them, so list references taken
            /// earlier see the change.
            /// </summary>
            public void Clear()
            {
                Dependent = "";
                IndependentList.Clear();
                Type = "";
                Coefficients.Clear();
                Form = "";
            }

            /// <summary>
            /// True only when all five members equal their constructor values, so a single
            /// coefficient or a non-empty Type makes it false. A null string member also makes it
            /// false, since each test compares with string.Empty.
            /// </summary>
            public bool IsEmpty()
            {
                if (Dependent == string.Empty && IndependentList.Count == 0 && Type == string.Empty && Coefficients.Count == 0 && Form == string.Empty)
                    return true;

                return false;
            }

            /// <summary>
            /// ToList creates new lists, so the copy's independents and coefficients can change
            /// without affecting this instance.
            /// </summary>
            public Equation Copy()
            {
                Equation newEquation = new Equation();
                newEquation.Dependent = this.Dependent;
                newEquation.IndependentList = this.IndependentList.ToList();
                newEquation.Type = this.Type;
                newEquation.Coefficients = this.Coefficients.ToList();
                newEquation.Form = this.Form;
                return newEquation;
            }

            #region Trendline
            /// <summary>
            /// Fills the trendline's equation form with real names: 'y' on the left is replaced by
            /// Dependent and 'x' on the right by the bracketed independent name, so form "y=2x+1"
            /// with Dependent Cost and independent Mass gives "Cost=2[Mass]+1". It returns empty
            /// text when there is no trendline or no names. It shows a message and returns empty
            /// text when there is not exactly one independent or the form does not split into two
            /// sides.
            /// </summary>
            public string GenerateEquationForm(TrendLineClass trendline)
            {
                if (trendline == null)
                    return "";

                if (this.Dependent == "" || this.IndependentList.Count == 0)
                    return "";

                if (IndependentList.Count() != 1)
                {
                    ApplicationSpace.EvroRixMessageBox.Show("Invalid number of independent!");
                    return "";
                }

                string x = "[" + IndependentList[0] + "]";

                // RemoveEmptyEntries drops empty pieces, so only the non-empty pieces around '='
                // are counted, and the check below requires exactly two.
                string[] sides = trendline.EquationForm.Split(new[] { "=" }, StringSplitOptions.RemoveEmptyEntries);
                if (sides.Count() != 2)
                {
                    ApplicationSpace.EvroRixMessageBox.Show("Multiple \"=\" characters in equation!");
                    return "";
                }

                string left = sides[0];
                string right = sides[1];
                // Replace substitutes every occurrence, so each 'y' on the left and each 'x' on
                // the right is replaced.
                return left.Replace("y", this.Dependent) + "=" + right.Replace("x", x);
            }

            /// <summary>
            /// Gives the text to place before a coefficient: nothing or '-' for the first term, and
            /// ' + ' or ' - ' with spaces for later terms. Zero is treated as non-negative.
            /// </summary>
            private string GetSign(double value, bool first)
            {
                if (value >= 0)
                {
                    if (first)
                        return "";
                    else
                        return " + ";
                }
                else
                {
                    if (first)
                        return "-";
                    else
                        return " - ";
                }
            }

            #endregion

            #region Import/Export XML
            /// <summary>
            /// Writes the whole equation, serialized by ToXMLString, as the value of an attribute
            /// named Equation; XmlWriter escapes the markup characters inside the attribute value.
            /// </summary>
            public void ToXMLAttribute(XmlWriter writer)
            {
                string tempString = ToXMLString();
                writer.WriteAttributeString("Equation", tempString);
            }
            #endregion

            #region Import/Export Excel
            /// <summary>
            /// Writes Dependent, each Independent, Type, each Coefficient and Form as Name/Value
            /// rows. Coefficients use the invariant culture, so the decimal separator is always a
            /// period.
            /// </summary>
            public void ToExcelWorksheet(IRange range)
            {
                DataTable dt = CreateNameValueDataTable();
                dt.Rows.Add("Dependent", this.Dependent);
                foreach (string independent in this.IndependentList)
                    dt.Rows.Add("Independent", independent);
                dt.Rows.Add("Type", this.Type);
                foreach (double coef in this.Coefficients)
                    dt.Rows.Add("Coefficient", coef.ToString(CultureInfo.InvariantCulture));
                dt.Rows.Add("Form", this.Form);
                range.CopyFromDataTable(dt, SetDataFlags.None);
            }

            /// <summary>
            /// Clears the equation and then loads it from a Name/Value range. Rows with empty
            /// values are skipped, and repeated Independent and Coefficient rows are appended in
            /// order. When the range or the data set is missing, it returns without clearing.
            /// </summary>
            public void FromExcelWorksheet(IRange range)
            {
                if (range == null)
                    return;

                DataSet ds = range.GetDataSet(GetDataFlags.FormattedText);
                if (ds == null || ds.Tables.Count == 0)
                    return;

                DataTable dt = ds.Tables[0];
                Clear();
                foreach (DataRow dr in dt.Rows)
                {
                    string name = dr["Name"].ToString();
                    object value = dr["Value"];

                    if (value == null || value.ToString().Length == 0)
                        continue;

                    if (name == "Dependent")
                        this.Dependent = value.ToString();
                    else if (name == "Independent")
                        this.IndependentList.Add(value.ToString());
                    else if (name == "Type")
                        this.Type = value.ToString();
                    else if (name == "Coefficient")
                    {
                        double v = Convert.ToDouble(value);
                        Coefficients.Add(v);
                    }
                    else if (name == "Form")
                        this.Form = value.ToString();
                }
            }
            #endregion

            #region Import/Export XML
            /// <summary>
            /// Serializes with indentation and without an XML declaration, so the result is a bare
            /// Equation element that can be embedded in other XML.
            /// </summary>
            private string ToXMLString()
            {
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                settings.OmitXmlDeclaration = true;

                using (StringWriter textWriter = new StringWriter())
                {
                    using (XmlWriter xmlWriter = XmlWriter.Create(textWriter, settings))
                    {
                        WriteXMLContent(xmlWriter);
                    }
                    return textWriter.ToString();
                }
            }

            /// <summary>
            /// Dependent, Type and Form are always written, even when empty. IndependentList and
            /// Coefficients are left out when their lists are empty, and FromXmlNode then keeps the
            /// matching lists unchanged.
            /// </summary>
            private void WriteXMLContent(XmlWriter writer)
            {
                writer.WriteStartElement("Equation");

                writer.WriteElementString("Dependent", this.Dependent);
                if (this.IndependentList.Count > 0)
                {
                    writer.WriteStartElement("IndependentList");
                    foreach (string independent in this.IndependentList)
                        writer.WriteElementString("Independent", independent);
                    writer.WriteEndElement();
                }
                writer.WriteElementString("Type", this.Type);
                if (Coefficients.Count > 0)
                {
                    writer.WriteStartElement("Coefficients");
                    foreach (double coefficient in this.Coefficients)
                        writer.WriteElementString("Coefficient", coefficient.ToString(CultureInfo.InvariantCulture));
                    writer.WriteEndElement();
                }
                writer.WriteElementString("Form", this.Form);
                writer.WriteEndElement();
            }

            /// <summary>
            /// Loads Equation XML text the same way as the FilterConditions loader. It unescapes
            /// the brackets, passes the document through a temp file named tempEquation.xml, and
            /// lays the parsed values over the current ones without clearing first. Errors are
            /// shown in a message box, and the temp file is deleted in finally.
            /// </summary>
            public void FromXMLString(string xmlString)
            {
                if (string.IsNullOrEmpty(xmlString))
                    return;

                string tempFilePath = "";

                try
                {
                    xmlString = xmlString.Replace("&lt;", "<").Replace("&gt;", ">");
                    tempFilePath = GetTempPath() + "tempEquation.xml";
                    XmlDocument doc = new XmlDocument();
                    doc.XmlResolver = null;
                    doc.LoadXml(xmlString);
                    doc.Save(tempFilePath);
                    doc.Load(tempFilePath);
                    XmlNode rootNode = doc.SelectSingleNode("Equation");
                    FromXmlNode(rootNode);
                }
                catch (Exception ex)
                {
                    ApplicationSpace.EvroRixMessageBox.Show(ex.Message, "Equation From String Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    if (File.Exists(tempFilePath))
                        File.Delete(tempFilePath);
                }
            }

            /// <summary>
            /// The three strings are overwritten and become empty when their element is missing.
            /// The two lists are replaced only when their container element is present.
            /// </summary>
            public void FromXmlNode(XmlNode rootNode)
            {
                if (rootNode == null)
                    return;

                Dependent = GetNodeTextValueFromPath(rootNode, "./Dependent");
                XmlNode tempNode = rootNode.SelectSingleNode("./IndependentList");
                if (tempNode != null)
                    FillIndependentList(tempNode);
                Type = GetNodeTextValueFromPath(rootNode, "./Type");
                tempNode = rootNode.SelectSingleNode("./Coefficients");
                if (tempNode != null)
                    FillCoefficients(tempNode);
                Form = GetNodeTextValueFromPath(rootNode, "./Form");
            }

            private void FillIndependentList(XmlNode independentListNode)
            {
                IndependentList.Clear();
                XmlNodeList nodeList = independentListNode.SelectNodes("./Independent");
                foreach (XmlNode independentNode in nodeList)
                    IndependentList.Add(independentNode.InnerText);
            }

            /// <summary>
            /// Each coefficient is parsed with the invariant culture. A non-numeric entry throws,
            /// and FromXMLString reports it.
            /// </summary>
            private void FillCoefficients(XmlNode coefficientsNode)
            {
                Coefficients.Clear();
                XmlNodeList nodeList = coefficientsNode.SelectNodes("./Coefficient");
                foreach (XmlNode coefficientNode in nodeList)
                    Coefficients.Add(Convert.ToDouble(coefficientNode.InnerText, CultureInfo.InvariantCulture));
            }
            #endregion

            #region Form

            /// <summary>
            /// Fills each {coefN} placeholder, counting N from 0, with the absolute value of
            /// coefficient N, formatted by FormattedStyle using the Decimal option. A coefficient
            /// of exactly 1 or -1 becomes empty text, and signs are left to the template. With form
            /// "{coef0}x + {coef1}", coefficients [2.5, 3] and 2 decimals, the result is "2.50x +
            /// 3.00". Placeholders with no matching coefficient stay as they are.
            /// </summary>
            public static string GetFullForm(string form, List<double> coefficients)
            {
                string fullForm = form;
                if (coefficients.Count == 0)
                    return fullForm;

                for (int i = 0; i < coefficients.Count; i++)
                {
                    string target = "{coef" + i.ToString(CultureInfo.InvariantCulture) + "}";
                    string value = "";
                    double coef = coefficients[i];
                    if (coef == 1 || coef == -1)
                        value = "";
                    else
                    {
                        double tempCoef = Math.Abs(coef);
                        value = tempCoef.ToString(GlobalDefinitions.FormattedStyle(tempCoef, ApplicationSpace.ApplicationOptions.Decimal));
                    }
                    fullForm = fullForm.Replace(target, value);
                }
                return fullForm;
            }
            #endregion
        }

        /// <summary>
        /// Holds a correlation selection: a list of item names, a list of item values and the two
        /// axis names. The two lists are written and read as separate groups of rows.
        /// </summary>
        public class Correlation
        {
            private List<string> m_selectedItemNames = new List<string>();
            private List<double> m_selectedItemValues = new List<double>();
            private string m_xAxisName = string.Empty;
            private string m_yAxisName = string.Empty;

            public List<string> SelectedItemNames
            {
                get { return m_selectedItemNames; }
                set { m_selectedItemNames = value; }
            }
            public List<double> SelectedItemValues
            {
                get { return m_selectedItemValues; }
                set { m_selectedItemValues = value; }
            }
            public string XAxisName
            {
                get { return m_xAxisName; }
                set { m_xAxisName = value; }
            }
            public string YAxisName
            {
                get { return m_yAxisName; }
                set { m_yAxisName = value; }
            }

            public void SetDefault()
            {
                m_xAxisName = string.Empty;
                m_yAxisName = string.Empty;
                m_selectedItemNames.Clear();
                m_selectedItemValues.Clear();
            }

            /// <summary>
            /// The copy gets new lists filled from this instance's lists, so the two objects can be
            /// edited separately.
            /// </summary>
            public Correlation Copy()
            {
                Correlation newCorrelation = new Correlation();
                newCorrelation.XAxisName = m_xAxisName;
                newCorrelation.YAxisName = m_yAxisName;
                newCorrelation.SelectedItemNames.AddRange(m_selectedItemNames);
                newCorrelation.SelectedItemValues.AddRange(m_selectedItemValues);
                return newCorrelation;
            }

            public bool IsEmpty()
            {
                if (m_xAxisName == string.Empty && m_yAxisName == string.Empty && m_selectedItemNames.Count == 0 && m_selectedItemValues.Count == 0)
                    return true;

                return false;
            }

            #region Import/Export Excel
            /// <summary>
            /// Writes all names, then all values in invariant form, then the two axis names, as
            /// Name/Value rows.
            /// </summary>
            public void ToExcelWorksheet(IRange range)
            {
                if (range == null)
                    return;

                DataTable dt = CreateNameValueDataTable();
                foreach (string name in m_selectedItemNames)
                    dt.Rows.Add("SelectedItemName", name);

                foreach (double value in m_selectedItemValues)
                    dt.Rows.Add("SelectedItemValue", value.ToString(CultureInfo.InvariantCulture));
                dt.Rows.Add("XAxisName", this.m_xAxisName);
                dt.Rows.Add("YAxisName", this.m_yAxisName);
                range.CopyFromDataTable(dt, SetDataFlags.None);
            }

            public void FromExcelWorksheet(IRange range)
            {
                if (range == null)
                    return;

                DataSet ds = range.GetDataSet(GetDataFlags.FormattedText);
                if (ds == null || ds.Tables.Count == 0)
                    return;

                DataTable dt = ds.Tables[0];
                SetDefault();
                foreach(DataRow dr in dt.Rows)
                {
                    string name = dr["Name"].ToString();
                    object value = dr["Value"];

                    if (value == null || value.ToString().Length == 0)
                        continue;

                    if (name == "SelectedItemName")
                        this.SelectedItemNames.Add(value.ToString());
                    else if (name == "SelectedItemValue")
                    {
                        double v = Convert.ToDouble(value);
                        this.SelectedItemValues.Add(v);
                    }
                    else if (name == "XAxisName")
                        this.XAxisName = value.ToString();
                    else if (name == "YAxisName")
                        this.YAxisName = value.ToString();
                }
            }
            #endregion

            #region Import/Export XML
            /// <summary>
            /// An empty or nonexistent path leaves the instance unchanged. Otherwise it resets and
            /// reads from the Correlation root; if that root is absent, the defaults remain.
            /// </summary>
            public void FromXMLFile(string xmlFilePath)
            {
                if (string.IsNullOrEmpty(xmlFilePath))
                    return;

                if (!File.Exists(xmlFilePath))
                    return;

                SetDefault();
                XmlDocument doc = new XmlDocument();
                doc.XmlResolver = null;
                doc.Load(xmlFilePath);
                XmlNode rootNode = doc.SelectSingleNode("/Correlation");
                FromXmlNode(rootNode);
            }

            /// <summary>
            /// Each list is replaced only when its container element exists. The axis names are
            /// always overwritten and become empty text when their element is absent.
            /// </summary>
            public void FromXmlNode(XmlNode rootNode)
            {
                if (rootNode == null)
                    return;

                XmlNode tempNode = rootNode.SelectSingleNode("./SelectedItemNames");
                if (tempNode != null)
                    FillSelectedItemNames(tempNode);
                tempNode = rootNode.SelectSingleNode("./SelectedItemValues");
                if (tempNode != null)
                    FillSelectedItemValues(tempNode);
                m_xAxisName = GetNodeTextValueFromPath(rootNode, "./XAxisName");
                m_yAxisName = GetNodeTextValueFromPath(rootNode, "./YAxisName");
            }

            private void FillSelectedItemNames(XmlNode selectedItemNamesNode)
            {
                m_selectedItemNames.Clear();
                XmlNodeList nodeList = selectedItemNamesNode.SelectNodes("./SelectedItemName");
                foreach (XmlNode selectedItemNameNode in nodeList)
                    m_selectedItemNames.Add(selectedItemNameNode.InnerText);
            }

            /// <summary>
            /// Values are parsed with the invariant culture, and a non-numeric entry throws out of
            /// this method.
            /// </summary>
            private void FillSelectedItemValues(XmlNode selectedItemValuesNode)
            {
                m_selectedItemValues.Clear();
                XmlNodeList nodeList = selectedItemValuesNode.SelectNodes("./SelectedItemValue");
                foreach (XmlNode selectedItemValueNode in nodeList)
                    m_selectedItemValues.Add(Convert.ToDouble(selectedItemValueNode.InnerText, CultureInfo.InvariantCulture));
            }
            #endregion
        }

        /// <summary>
        /// Holds a pair of names, X and Y, together with a numeric value.
        /// </summary>
        public class CorrelationXY
        {
            private string m_x;
            private string m_y;
            private double m_value;

            public string X
            {
                get { return m_x; }
                set { m_x = value; }
            }
            public string Y
            {
                get { return m_y; }
                set { m_y = value; }
            }
            public double Value
            {
                get { return m_value; }
                set { m_value = value; }
            }
        }

        /// <summary>
        /// Holds the selected item names and an optional x value. A null DefineX means no value;
        /// the Excel form keeps it as an empty cell and the XML form as an empty or missing
        /// element.
        /// </summary>
        public class RegressionEquation
        {
            private List<string> m_selectedItemNames = new List<string>();
            private double? m_defineX = null;

            public List<string> SelectedItemNames
            {
                get { return m_selectedItemNames; }
                set { m_selectedItemNames = value; }
            }
            public double? DefineX
            {
                get { return m_defineX; }
                set { m_defineX = value; }
            }

            public void SetDefault()
            {
                m_selectedItemNames.Clear();
                m_defineX = null;
            }

            public bool IsEmpty()
            {
                if (m_selectedItemNames.Count == 0 && m_defineX == null)
                    return true;

                return false;
            }

            public RegressionEquation Copy()
            {
                RegressionEquation newRE = new RegressionEquation();
                newRE.DefineX = m_defineX;
                newRE.SelectedItemNames.AddRange(m_selectedItemNames);
                return newRE;
            }
            #region Import/Export Excel
            /// <summary>
            /// Writes nothing and leaves the range untouched when no names are selected. DefineX is
            /// written in invariant form, or as an empty value when it is null; the reader skips
            /// empty values, so a null DefineX stays null across a round trip.
            /// </summary>
            public void ToExcelWorksheet(IRange range)
            {
                if (range == null || m_selectedItemNames.Count == 0)
                    return;

                DataTable dt = GlobalDefinitions.CreateNameValueDataTable();
                foreach (string name in m_selectedItemNames)
                    dt.Rows.Add("SelectedItemName", name);

                if (m_defineX != null)
                {
                    double value = (double)this.m_defineX;
                    dt.Rows.Add("DefineX", value.ToString(CultureInfo.InvariantCulture));
                }
                else
                    dt.Rows.Add("DefineX", "");
                range.CopyFromDataTable(dt, SetDataFlags.None);
            }

            /// <summary>
            /// Resets and then reads the names and DefineX from Name/Value rows, parsing the number
            /// in the current culture.
            /// </summary>
            public void FromExcelWorksheet(IRange range)
            {
                if (range == null)
                    return;

                DataSet ds = range.GetDataSet(GetDataFlags.FormattedText);
                if (ds == null || ds.Tables.Count == 0)
                    return;

                DataTable dt = ds.Tables[0];
                SetDefault();
                foreach (DataRow dr in dt.Rows)
                {
                    string name = dr["Name"].ToString();
                    object value = dr["Value"];

                    if (value == null || value.ToString().Length == 0)
                        continue;

                    if (name == "SelectedItemName")
                        this.SelectedItemNames.Add(value.ToString());
                    else if (name == "DefineX")
                        this.DefineX = Convert.ToDouble(value);
                }
            }
            #endregion

            #region Import/Export XML
            /// <summary>
            /// An empty or nonexistent path changes nothing. The reset happens only after the file
            /// is known to exist.
            /// </summary>
            public void FromXMLFile(string xmlFilePath)
            {
                if (string.IsNullOrEmpty(xmlFilePath))
                    return;

                if (!File.Exists(xmlFilePath))
                    return;

                SetDefault();
                XmlDocument doc = new XmlDocument();
                doc.XmlResolver = null;
                doc.Load(xmlFilePath);
                XmlNode rootNode = doc.SelectSingleNode("/RegressionEquation");
                FromXmlNode(rootNode);
            }

            public void FromXmlNode(XmlNode rootNode)
            {
                if (rootNode == null)
                    return;

                XmlNode tempNode = rootNode.SelectSingleNode("./SelectedItemNames");
                if (tempNode != null)
                    FillSelectedItemNames(tempNode);
                // An empty or missing DefineX keeps the current value, which is null after
                // FromXMLFile's reset. A non-numeric value throws.
                string defineXString = GetNodeTextValueFromPath(rootNode, "./DefineX");
                if (defineXString != "")
                    this.m_defineX = Convert.ToDouble(defineXString, CultureInfo.InvariantCulture);
            }

            private void FillSelectedItemNames(XmlNode selectedItemNamesNode)
            {
                m_selectedItemNames.Clear();
                XmlNodeList nodeList = selectedItemNamesNode.SelectNodes("./SelectedItemName");
                foreach (XmlNode selectedItemNameNode in nodeList)
                    m_selectedItemNames.Add(selectedItemNameNode.InnerText);
            }
            #endregion
        }

        /// <summary>
        /// Records one page name and its checked state. UpdateVisibility sets both together; the
        /// properties themselves are read-only.
        /// </summary>
        public class RibbonBarViewTabOptions
        {
            private string m_pageName = "";
            private bool m_isChecked = false;

            public string PageName
            {
                get { return m_pageName; }
            }
            public bool IsChecked
            {
                get { return m_isChecked; }
            }

            public void SetDefault()
            {
                m_pageName = "";
                m_isChecked = false;
            }

            public void UpdateVisibility(string pageName, bool isChecked)
            {
                m_pageName = pageName;
                m_isChecked = isChecked;
            }
        }

        /// <summary>
        /// Home-tab state for the data grid: the view filter, the selected column and row, the
        /// previously selected column, a column waiting for a visibility change, and the list of
        /// hidden columns. The constructor calls SetDefault, so a new instance shows all columns
        /// with nothing selected.
        /// </summary>
        public class RibbonBarHomeTabOptions
        {
            private GlobalDefinitions.DataGridViewOption m_dataGridViewOption = DataGridViewOption.All;
            private string m_selectedColumnName = string.Empty;
            private string m_previousSelectedColumnName = string.Empty;
            private Guid m_selectedRowId = Guid.Empty;
            private string m_columnToChangeVisibility = string.Empty;

            private List<string> m_hiddenColumnList = new List<string>();

            public RibbonBarHomeTabOptions()
            {
                SetDefault();
            }

            public void SetDefault()
            {
                m_dataGridViewOption = GlobalDefinitions.DataGridViewOption.All;
                m_selectedColumnName = string.Empty;
                m_previousSelectedColumnName = string.Empty;
                m_selectedRowId = Guid.Empty;
                m_columnToChangeVisibility = string.Empty;
                m_hiddenColumnList.Clear();
            }

            /// <summary>
            /// Clears the selected column through the field rather than the property, so no
            /// independent variable rebuild runs, and PreviousSelectedColumnName keeps its value.
            /// </summary>
            public void ClearColumnRowSelection()
            {
                m_selectedColumnName = string.Empty;
                m_selectedRowId = Guid.Empty;
            }

            public DataGridViewOption DataGridViewOption
            {
                get { return m_dataGridViewOption; }
                set { m_dataGridViewOption = value; }
            }

            /// <summary>
            /// Setting a column that differs from the previous one triggers
            /// RebuildIndependentVariableList. The field is assigned before that call because the
            /// rebuild reads SelectedColumnName.
            /// </summary>
            public string SelectedColumnName
            {
                get { return m_selectedColumnName; }
                set {
                    m_selectedColumnName = value;
                    if (m_previousSelectedColumnName != m_selectedColumnName)
                    {
                        GlobalDefinitions.RebuildIndependentVariableList();
                    }

                    // A non-empty name becomes the new previous name. An empty name replaces it
                    // only while the project action is Open, which also sets RebuildDVComboBox.
                    // Trace: setting 'A' rebuilds and stores 'A'; setting '' rebuilds but, outside
                    // Open, keeps 'A'; setting 'A' again then matches the previous name and skips
                    // the rebuild.
                    if (m_selectedColumnName.Length > 0)
                    {
                        m_previousSelectedColumnName = m_selectedColumnName;
                    }
                    else
                    {
                        if (ApplicationSpace.Workspace.Project.ProjectActionEnum == ProjectActionEnum.Open)
                        {
                            m_previousSelectedColumnName = m_selectedColumnName;
                            ApplicationSpace.RebuildDVComboBox = true;
                        }
                    }
                }
            }

            public string PreviousSelectedColumnName
            {
                get
                {
                    return m_previousSelectedColumnName;
                }
                set
                {
                    m_previousSelectedColumnName = value;
                }
            }

            public Guid SelectedRowId
            {
                get
                {
                    return m_selectedRowId;
                }
                set
                {
                    m_selectedRowId = value;
                }
            }

            public string ColumnToChangeVisibility
            {
                get
                {
                    return m_columnToChangeVisibility;
                }
                set
                {
                    m_columnToChangeVisibility = value;
                }
            }

            public List<string> HiddenColumnList
            {
                get
                {
                    return m_hiddenColumnList;
                }
                set
                {
                    m_hiddenColumnList = value;
                }
            }

            /// <summary>
            /// Applies the pending ColumnToChangeVisibility, which must be set before the call and
            /// is cleared afterwards. Showing removes one occurrence of the name from the hidden
            /// list. Hiding appends the name, so hiding twice adds it twice; if the column is the
            /// workspace's selected column, the selection is cleared through the property so its
            /// rebuild logic runs.
            /// </summary>
            public void ChangeColumnVisibility(bool isShown)
            {
                if (isShown)
                    m_hiddenColumnList.Remove(m_columnToChangeVisibility);
                else
                {
                    m_hiddenColumnList.Add(m_columnToChangeVisibility);
                    if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName == m_columnToChangeVisibility)
                        ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName = "";
                }
                m_columnToChangeVisibility = "";
            }
        }

        /// <summary>
        /// Holds a statistic name. ColumnName always returns "Data".
        /// </summary>
        public class DistributionFinderGroupFindingsOptions
        {
            public string StatisticsName { get; set; }
            public string ColumnName { get {return "Data"; } }
        }

        /// <summary>
        /// Finding-group state. SetDefault turns both button flags off, clears the finding id and
        /// group name, and replaces the nested options with a new object, so references to the old
        /// object no longer follow this instance.
        /// </summary>
        public class RibbonBarHomeTabFindingGroupOptions
        {
            public RibbonBarHomeTabFindingGroupOptions()
            {
                SetDefault();
            }

            public void SetDefault()
            {
                CreateFindingButtonEnabled = false;
                CreateFindingButtonClicked = false;
                FindingId = Guid.Empty;
                GroupName = "";
                DistributionFinderGroupFindingsOptions = new DistributionFinderGroupFindingsOptions();
            }

            public bool CreateFindingButtonEnabled { get; set; }
            public bool CreateFindingButtonClicked { get; set; }
            public string GroupName { get; set; }

            public Guid FindingId { get; set; }
            public DistributionFinderGroupFindingsOptions DistributionFinderGroupFindingsOptions { get; set; }
        }

        /// <summary>
        /// The constructor calls SetDefault, so both flags start as false.
        /// </summary>
        public class RibbonBarHomeTabCalibrationGroupOptions
        {
            public RibbonBarHomeTabCalibrationGroupOptions()
            {
                SetDefault();
            }

            public void SetDefault()
            {
                CalibrateFindingsButtonEnabled = false;
                CalibrateFindingsButtonClicked = false;
            }

            public bool CalibrateFindingsButtonEnabled { get; set; }
            public bool CalibrateFindingsButtonClicked { get; set; }
        }

        /// <summary>
        /// A selected column and a numeric range. SetDefault sets the column to empty text and both
        /// bounds to 0.
        /// </summary>
        public class DistributionFinderOptions
        {
            private string m_selectedColumnName = "";
            private double m_minimum = 0;
            private double m_maximum = 0;

            public void SetDefault()
            {
                m_selectedColumnName = "";
                m_minimum = 0;
                m_maximum = 0;
            }

            public string SelectedColumnName
            {
                get { return m_selectedColumnName; }
                set { m_selectedColumnName = value; }
            }

            public double Minimum
            {
                get { return m_minimum; }
                set { m_minimum = value; }
            }

            public double Maximum
            {
                get { return m_maximum; }
                set { m_maximum = value; }
            }
        }

        /// <summary>
        /// IndependentVariable and IndependentVariableList are kept mutually exclusive: setting one
        /// clears the other. Assigning the same string, or the same list instance, again does
        /// nothing.
        /// </summary>
        public class DependencyFinderOptions
        {
            private string m_dependentVariable = "";
            private string m_independentVariable = "";
            private List<string> m_independentVariableList = new List<string>();

            public string DependentVariable
            {
                get { return m_dependentVariable; }
                set {
                    if (m_dependentVariable == value)
                        return;
                    m_dependentVariable = value;
                }
            }

            public string IndependentVariable
            {
                get { return m_independentVariable; }
                set {
                    if (m_independentVariable == value)
                        return;
                    m_independentVariable = value;
                    // The list is cleared in place, so a list object that a caller assigned
                    // earlier is emptied too.
                    m_independentVariableList.Clear();
                }
            }

            public List<string> IndependentVariableList
            {
                get { return m_independentVariableList; }
                set {
                    if (m_independentVariableList == value)
                        return;
                    m_independentVariableList = value;
                    // The new list is stored by reference, not copied.
                    m_independentVariable = "";
                }
            }

            public void SetDefault()
            {
                m_dependentVariable = "";
                m_independentVariable = "";
                m_independentVariableList.Clear();
            }
        }

        /// <summary>
        /// Starts as Undefined, and SetDefault returns it to Undefined.
        /// </summary>
        public class ExportOptions
        {
            private ExportFindingsEnum m_exportEnum = ExportFindingsEnum.Undefined;

            public ExportFindingsEnum ExportEnum
            {
                get { return m_exportEnum; }
                set { m_exportEnum = value; }
            }

            public void SetDefault()
            {
                m_exportEnum = ExportFindingsEnum.Undefined;
            }
        }

        /// <summary>
        /// The import source is either an Excel file name or a DataTable; setting one clears the
        /// other. Every assignment to ValidationSucceed raises
        /// OnImportOptionValidationSucceedChanged, even when the value is unchanged.
        /// </summary>
        public class ImportOptions
        {
            private string m_excelFileName = "";
            private DataTable m_dataTable = null;
            private bool m_validationSucceed = false;
            private Guid m_projectId = Guid.Empty;

            public delegate void ImportOptionValidationSucceedChangedEventHandler(object sender, EventArgs e);
            public event ImportOptionValidationSucceedChangedEventHandler OnImportOptionValidationSucceedChanged;

            public string ExcelFileName
            {
                get { return m_excelFileName; }
                set { m_excelFileName = value; m_dataTable = null; }
            }
            public DataTable DataTable
            {
                get { return m_dataTable; }
                set { m_dataTable = value; m_excelFileName = ""; }
            }
            public bool ValidationSucceed
            {
                get { return m_validationSucceed; }
                set
                {
                    m_validationSucceed = value;
                    if (OnImportOptionValidationSucceedChanged != null)
                        OnImportOptionValidationSucceedChanged(this, EventArgs.Empty);
                }
            }

            public Guid ProjectId
            {
                get { return m_projectId; }
                set { m_projectId = value; }
            }

            /// <summary>
            /// Assigns the fields directly, so a reset does not raise the validation event.
            /// </summary>
            public void SetDefault()
            {
                m_excelFileName = "";
                m_dataTable = null;
                m_validationSucceed = false;
                m_projectId = Guid.Empty;
            }
        }

        /// <summary>
        /// Links a property item name to a dictionary of named values stored as untyped objects.
        /// </summary>
        public class MultiCurveIndependentVariableData
        {
            private string m_propertyItemName = "";
            private Dictionary<string, object> m_independentVariableDict = new Dictionary<string, object>();
            public string PropertyItemName
            {
                get { return m_propertyItemName; }
                set { m_propertyItemName = value; }
            }
            public Dictionary<string, object> IndependentVariableDict
            {
                get { return m_independentVariableDict; }
                set { m_independentVariableDict = value; }
            }
        }


        public static string EmptyValue = "(Empty)";

        /// <summary>
        /// Validation result for one imported cell: the parsed column info, a cell-level error
        /// code, a generated message and a suggested fix. Assigning ErrorCode regenerates
        /// ErrorMessage at once, but SuggestedFix is filled only when GenerateSuggestedFix is
        /// called after ColumnInfo is set.
        /// </summary>
        public class SpreadSheetGearCellInfo
        {
            private ColumnInfo m_columnInfo = new ColumnInfo();
            private GlobalDefinitions.ValidationErrorCode m_errorCode = ValidationErrorCode.Undefined;
            private string m_suggestedFix = "";
            private string m_errorMessage = "";

            public ColumnInfo ColumnInfo
            {
                get { return m_columnInfo; }
                set { m_columnInfo = value; }
            }
            public string SuggestedFix
            {
                get { return m_suggestedFix; }
            }
            public string ErrorMessage
            {
                get { return m_errorMessage; }
            }

            public ValidationErrorCode ErrorCode
            {
                get { return m_errorCode; }
                set
                {
                    m_errorCode = value;
                    GenerateErrorMessage();
                }
            }

            /// <summary>
            /// Only MissingRequiredValue has a message; any other code clears it.
            /// </summary>
            private void GenerateErrorMessage()
            {
                if (m_errorCode == ValidationErrorCode.MissingRequiredValue)
                    m_errorMessage = "Value can't be null or empty!";
                else
                    m_errorMessage = "";
            }

            /// <summary>
            /// Builds the fix text from the column's unit conversion error, then lets a cell-level
            /// MissingRequiredValue replace it. Undefined and any code without a case go to the
            /// default branch, which leaves m_suggestedFix as it was.
            /// </summary>
            public void GenerateSuggestedFix()
            {
                // Built before the switch on every call, so the column's UnitConversion and its
                // SupportedUnitList must be set even when the error code is something else.
                string supportedUnitString = "The supported units are: " + string.Join(",", m_columnInfo.UnitConversion.SupportedUnitList.ToArray());
                switch (m_columnInfo.UnitConversion.ErrorCode)
                {
                    case DataTypeValidationErrorCode.ObjectIsNull:
                        m_suggestedFix = "";
                        break;
                    case GlobalDefinitions.DataTypeValidationErrorCode.NewPropertyMissingValueType:
                        m_suggestedFix = "The correct syntax should be 'PropertyName (valueType)' or 'PropertyName (valueType;unit)'.";
                        break;
                    case GlobalDefinitions.DataTypeValidationErrorCode.ExistingPropertyMissingValueType:
                        // Proposes the header with its type and unit: name Mass, short name Number
                        // and unit kg give "Mass (Number; kg )", and with no unit the result is
                        // "Mass (Number )".
                        string suggestString = " (" + m_columnInfo.UnitConversion.ValueTypeShortName;
                        if (m_columnInfo.UnitConversion.Unit.Length > 0)
                            suggestString += "; " + m_columnInfo.UnitConversion.Unit + " )";
                        else
                            suggestString += " )";
                        m_suggestedFix = m_columnInfo.Name + suggestString;
                        break;
                    case GlobalDefinitions.DataTypeValidationErrorCode.InvalidValueType:
                        m_suggestedFix = "";
                        break;
                    case GlobalDefinitions.DataTypeValidationErrorCode.MissingPropertyNameOrParenthese:
                        m_suggestedFix = "Missing property name or matching parenthese.";
                        break;
                    case GlobalDefinitions.DataTypeValidationErrorCode.MissingRequiredEBYColumn:
                        m_suggestedFix = "Add a 'Economic Base Year (Number)' column.";
                        break;
                    case GlobalDefinitions.DataTypeValidationErrorCode.MissingUnit:
                        m_suggestedFix = m_columnInfo.Name + " (" + m_columnInfo.UnitConversion.ValueTypeShortName + "; " + m_columnInfo.UnitConversion.Unit + " )";
                        break;
                    case GlobalDefinitions.DataTypeValidationErrorCode.UnitNotSupport:
                        m_suggestedFix = supportedUnitString;
                        break;
                    case GlobalDefinitions.DataTypeValidationErrorCode.UnitNeedConversion:
                        m_suggestedFix = "Click the 'Normalize' button to convert different units used in this column to the unit defined in this column header.";
                        break;
                    case GlobalDefinitions.DataTypeValidationErrorCode.InvalidKind:
                        // Lists the Kind names in enum value order, leaving out Undefined and
                        // CalibratedInput, which gives "Input,Metric,Attribute".
                        List<string> supportedKindList = new List<string>();
                        foreach (GlobalDefinitions.Kind kind in Enum.GetValues(typeof(GlobalDefinitions.Kind)))
                            if (kind != GlobalDefinitions.Kind.Undefined && kind != GlobalDefinitions.Kind.CalibratedInput)
                                supportedKindList.Add(kind.ToString());
                        string supportedKindString = String.Join(",", supportedKindList.ToArray());
                        m_suggestedFix = "The supported kind are: " + supportedKindString;
                        break;
                    case DataTypeValidationErrorCode.InvalidCountry:
                        List<string> supportedCountryList = new List<string>();
                        foreach (var country in ApplicationSpace.Workspace.Countries.GetCountries())
                            supportedCountryList.Add(country.CountryCode);
                        string supportedCountryString = String.Join(",", supportedCountryList.ToArray());
                        m_suggestedFix = "The supported kind are: " + supportedCountryString;
                        break;
                    case DataTypeValidationErrorCode.InvalidEBY:
                        // Quotes the ValidEBY bounds, giving "Economic Base Year should be between
                        // 1900 and 2200".
                        m_suggestedFix = "Economic Base Year should be between " + GlobalDefinitions.ValidEBY.Min.ToString() + " and " + GlobalDefinitions.ValidEBY.Max.ToString();
                        break;
                    case DataTypeValidationErrorCode.FixColumnHeaderFirst:
                        m_suggestedFix = "";
                        break;
                    case DataTypeValidationErrorCode.ValueNotMatchTypeDefinition:
                        m_suggestedFix = "Please change the file then reimport it.";
                        break;
                    case DataTypeValidationErrorCode.InvalidSoftwareLanguage:
                        string supportedLanguageString = String.Join(",", ApplicationSpace.Workspace.SoftwareLanguages.GetSoftwareLanguageDispNames());
                        m_suggestedFix = "The supported software languages are: " + supportedLanguageString;
                        break;
                    default:
                        break;
                }

                // Runs after the switch, so a missing required value takes precedence over any
                // header-level advice.
                if (m_errorCode == ValidationErrorCode.MissingRequiredValue)
                    m_suggestedFix = "Change the file to add a value in this cell then reimport it.";
            }
        }

        public enum ValidationErrorCode
        {
            Undefined = 0,
            MissingRequiredValue = 1
        }

        /// <summary>
        /// Header and value validation outcomes; GenerateSuggestedFix turns each one into its
        /// advice text.
        /// </summary>
        public enum DataTypeValidationErrorCode
        {
            Undefined = 0,
            ObjectIsNull = 1,
            NewPropertyMissingValueType = 2,
            ExistingPropertyMissingValueType = 3,
            InvalidValueType = 4,
            MissingPropertyNameOrParenthese = 5,
            MissingRequiredEBYColumn = 6,
            MissingUnit = 7,
            UnitNotSupport = 8,
            UnitNeedConversion = 9,
            InvalidKind = 10,
            InvalidCountry = 11,
            InvalidEBY = 12,
            FixColumnHeaderFirst = 13,
            ValueNotMatchTypeDefinition = 14,
            InvalidSoftwareLanguage = 15
        }

        /// <summary>
        /// Tracks which of four finder tabs have finished while a wait cursor is shown. Build must
        /// run first: it registers Distribution Finder, Dependency Finder, Curve Finder and
        /// MultiCurve Finder as unfinished and sets the wait cursor. Once the last tab is marked
        /// finished, the dictionary is emptied and the default cursor is restored.
        /// </summary>
        public class TFCursorState
        {
            private Dictionary<string, bool> m_tabFinishedDict = new Dictionary<string, bool>();

            public Dictionary<string, bool> TabFinishedDict { get { return m_tabFinishedDict; } }

            /// <summary>
            /// An unknown tab name throws. Because a completed cycle empties the dictionary,
            /// marking any tab again before the next Build also throws.
            /// </summary>
            public void SetTabFinished(string tabName)
            {
                if (m_tabFinishedDict.ContainsKey(tabName))
                {
                    m_tabFinishedDict[tabName] = true;
                    if (IsAllTabsFinished())
                        SetDefaultValues();
                }
                else
                    throw new Exception("Tab not found!");
            }

            /// <summary>
            /// True when no entry is false, which includes an empty dictionary before Build or
            /// after a completed cycle.
            /// </summary>
            public bool IsAllTabsFinished()
            {
                foreach (var pair in m_tabFinishedDict)
                {
                    if (!pair.Value)
                        return false;
                }
                return true;
            }

            public void SetDefaultValues()
            {
                this.m_tabFinishedDict.Clear();
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }

            public void Build()
            {
                m_tabFinishedDict.Clear();
                m_tabFinishedDict.Add("Distribution Finder", false);
                m_tabFinishedDict.Add("Dependency Finder", false);
                m_tabFinishedDict.Add("Curve Finder", false);
                m_tabFinishedDict.Add("MultiCurve Finder", false);
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            }
        }

        /// <summary>
        /// Per-column flags for whether the column is checked in each of three finders; all start
        /// as false.
        /// </summary>
        public class ColumnCheckedStateInFinders
        {
            private bool m_checkedInCurveFinder = false;
            private bool m_checkedInMultiCurveFinder = false;
            private bool m_checkedInDependencyFinder = false;

            public bool CheckedInCurveFinder
            {
                get { return m_checkedInCurveFinder; }
                set { m_checkedInCurveFinder = value; }
            }
            public bool CheckedInMultiCurveFinder
            {
                get { return m_checkedInMultiCurveFinder; }
                set { m_checkedInMultiCurveFinder = value; }
            }
            public bool CheckedInDependencyFinder
            {
                get { return m_checkedInDependencyFinder; }
                set { m_checkedInDependencyFinder = value; }
            }
        }

        /// <summary>
        /// File name for each part of a saved package. GetKBControlFileName returns an empty string
        /// for a tag that has no entry here.
        /// </summary>
        private static Dictionary<KBFileTagEnum, string> KbFileNamesDict = new Dictionary<KBFileTagEnum, string>
        {
            { KBFileTagEnum.MainData, "data.xlsx" },
            { KBFileTagEnum.FilterConditions, "filterConditions.xml" },
            { KBFileTagEnum.FilterConditionsEXCEL, "filterConditions.xlsx" },
            { KBFileTagEnum.PropertyDataCSV, "propertyDataTable.csv" },
            { KBFileTagEnum.PropertyDataEXCEL, "propertyDataTable.xlsx" },
            { KBFileTagEnum.DataGridDataCSV, "dataGridDataTable.csv" },
            { KBFileTagEnum.DataGridDataEXCEL, "dataGridDataTable.xlsx" },
            { KBFileTagEnum.Findings, "findings.xml" },
            { KBFileTagEnum.Correlation, "correlation.xml" },
            { KBFileTagEnum.RegressionEquation, "regressionEquation.xml" },
            { KBFileTagEnum.DistributionDataCSV, "distributionDataTable.csv" },
            { KBFileTagEnum.DistributionDataEXCEL, "distributionDataTable.xlsx" },
            { KBFileTagEnum.CostObjectData, "costObjectDataTable.xlsx" },
            { KBFileTagEnum.Version, "version.txt" },
            { KBFileTagEnum.CalibrationsEXCEL, "Calibrations.xlsx" }
        };

        /// <summary>
        /// Dictionary key that combines a column name with a Kind. As with ParentItem, Equals and
        /// GetHashCode use both fields, and Name must be non-null before the key is hashed.
        /// </summary>
        public class ColumnAndKindKey
        {
            private string m_name;
            private Kind m_kind;

            public string Name
            {
                get { return m_name; }
                set { m_name = value; }
            }
            public Kind Kind
            {
                get { return m_kind; }
                set { m_kind = value; }
            }

            public ColumnAndKindKey Copy()
            {
                ColumnAndKindKey newKey = new ColumnAndKindKey();
                newKey.m_name = this.m_name;
                newKey.m_kind = this.m_kind;
                return newKey;
            }

            public override bool Equals(object obj)
            {
                ColumnAndKindKey a = obj as ColumnAndKindKey;
                if (a == null)
                    return false;

                if (this.m_name == a.Name && this.m_kind == a.Kind)
                    return true;

                return false;
            }

            public override int GetHashCode()
            {
                return this.Name.GetHashCode() ^ this.m_kind.GetHashCode();
            }
        }

        /// <summary>
        /// Links a worksheet column's index and name to its unit conversion data.
        /// </summary>
        public class ExcelColumnAndUNC
        {
            private int m_columnIndex;
            private string m_columnName;
            private UnitConversion m_unc;

            public int ColumnIndex
            {
                get { return m_columnIndex; }
                set { m_columnIndex = value; }
            }
            public string ColumnName
            {
                get { return m_columnName; }
                set { m_columnName = value; }
            }
            public UnitConversion UNC
            {
                get { return m_unc; }
                set { m_unc = value; }
            }
        }

        /// <summary>
        /// Holds the result of parsing a column header. The constructor sets empty names and a new
        /// UnitConversion, so UNC is not null unless a caller assigns null.
        /// </summary>
        public class ColumnHeaderParse
        {
            private string _propertyName;
            private string _nonMangledName;
            private UnitConversion _unc;

            public string NonMangledName
            {
                get { return _nonMangledName; }
                set { _nonMangledName = value; }
            }

            public string PropertyName
            {
                get { return _propertyName; }
                set { _propertyName = value; }
            }

            public UnitConversion UNC
            {
                get { return _unc; }
                set { _unc = value; }
            }

            public ColumnHeaderParse()
            {
                _propertyName = "";
                _nonMangledName = "";
                _unc = new UnitConversion();
            }
        }

        public enum ApplicationOwner
        {
            EvroRix = 0,
            EvroRixFixture = 1,
            PowerBI = 2,
            Undefined = 3
        }

        public enum ApplicationState
        {
            Full = 0,
            TransactionalNew = 1,
            TransactionalNewDataSet = 2,
            TransactionalView = 3,
            TransactionalEdit = 4,
            TransactionalFullEdit = 5,
            Exit = 6,
            TransactionalNewExit = 7,
            TransactionalEditExit = 8,
            Undefined = 9
        }

        public enum IntrinsicTypeEnum
        {
            Long = 3,
            Double = 5,
            Date = 7,
            String = 8,
            GUID = 72
        }

        /// <summary>
        /// GenerateSuggestedFix lists these members and offers all of them except Undefined and
        /// CalibratedInput.
        /// </summary>
        public enum Kind
        {
            Input = 0,
            Metric = 1,
            Attribute = 2,
            CalibratedInput = 3,
            Undefined = 4
        }

        /// <summary>
        /// FindingMethodDict holds display text for each member.
        /// </summary>
        public enum FindingMethodEnum
        {
            Data = 0,
            Distribution = 1,
            CurveFit = 2,
            MultiCurveFit = 3,
            RegressionEquation = 4
        }

        /// <summary>
        /// Each member has a file name in KbFileNamesDict.
        /// </summary>
        public enum KBFileTagEnum
        {
            MainData = 0,
            FilterConditions = 1,
            FilterConditionsEXCEL = 2,
            PropertyDataCSV = 3,
            PropertyDataEXCEL = 4,
            DataGridDataCSV = 5,
            DataGridDataEXCEL = 6,
            Findings = 7,
            Correlation = 8,
            RegressionEquation = 9,
            DistributionDataCSV = 10,
            DistributionDataEXCEL = 11,
            CostObjectData = 12,
            Version = 13,
            CalibrationsEXCEL = 14
        }

        public enum FindingType
        {
            InputFinding = 0,
            CostObjectFinding = 1
        }

        public enum SaveFileDialogActionEnum
        {
            SaveProject = 0,
            SaveAsProject = 1,
            ExportAllData = 2,
            ExportFilteredData = 3,
            ExportFindings = 4
        }

        public enum ExportFindingsEnum
        {
            Project = 0,
            Shared = 1,
            Both = 2,
            Undefined = 3
        }

        public enum OpenFileDialogActionEnum
        {
            OpenProject = 0,
            ImportExcel = 1,
            ReplaceDataSource = 2
        }

        public enum MessageBoxActionEnum
        {
            None = 0,
            SaveAndCloseProject = 1,
            SaveCloseAndNewProject = 2,
            SaveCloseAndOpenNewProject = 3,
            SaveCloseAndOpenRecentProject = 4,
            SaveCloseAndOpenFileDialogProject = 5,
            CloseApp = 6,
            DeleteFinding = 7,
            DeleteFindingContent = 8,
            CreateFinding = 9,
            ReplaceCurveEquationFinding = 10,
            ReplaceMainDataGridFinding = 11,
            ReplaceMultiCurveFinding = 12,
            ReplaceDistributionFinding = 13,
            DeleteLogFile = 14,
            InvalidLicense = 15,
            CloseProject = 16,
            SaveDataSetToDB = 17,
            NA = 18,
            NC = 19,
            NAAndNC = 20,
            Both = 21
        }

        public enum DataGridViewOption
        {
            All = 0,
            TextOnly = 1,
            NonText = 2
        }

        public enum MainDataSourceEnum
        {
            FindingData = 0,
            MainData = 1
        }

        public enum FindingActionEnum
        {
            Create = 0,
            Replace = 1,
            Edit = 2,
            Calibrate = 3
        }

        public enum ProjectActionEnum
        {
            Search = 0,
            Save = 1,
            SaveAs = 2,
            Open = 3,
            Export = 4
        }

        public enum MessageEnum
        {
            PushFinding = 0,
            BroadCastMessage = 1
        }

        /// <summary>
        /// ValidationActionString holds display text for each member.
        /// </summary>
        public enum ValidationAction
        {
            None = 0,
            FixHeaders = 1,
            FixData = 2,
            Normalize = 3,
            Save = 4,
            OK = 5
        }

        public enum TPRangeCheckEnum
        {
            Pass = 0,
            Failed = 1,
            Unknown = 2
        }

        public enum XMLInputCategory
        {
            Input = 0,
            Output = 1,
            Attribute = 2
        }

        public enum CalibrationStatus
        {
            NotRun = 0,
            FoundValue = 1,
            NotFoundValue = 2
        }

        public enum CreateFindingValidationErrorEnum
        {
            None = 0,
            EmptyName = 1,
            DuplicatedFindingName = 2,
            DuplicatedFCColumnNameSameFC = 3,
            DuplicatedFCColumnNameDifferentFC = 4
        }

        public enum UpdateValidationErrorEnum
        {
            None = 0,
            InvalidDataType = 1,
            MissingValue = 2,
            MissingSelectedColumn = 3,
            MissingColumnInFilterCondition = 4,
            MissingDependentVariable = 5,
            MissingIndependentVariables = 6,
            NotAllFullNonSameNumericColumn = 7,
            NoFullNonSameNumericColumns = 8,
            NotEnoughRows = 9,
            NotEnoughRowsForMultiCurve = 10,
            DuplicatedName = 11,
            HasInvalidFindingContent = 12,
            OutOfTruePlanningRange = 13
        }

        public enum SaveToDatabaseValidationErrorEnum
        {
            None = 0,
            DataSetNameError = 1,
            NoTagsToAddError = 2,
            TagNameError = 3
        }

        public enum ApplicationControls
        {
            MainData = 0,
            DistributionFinder = 1,
            DependencyFinder = 2,
            CurveFinder = 3,
            MultiCurveFinder = 4,
            Findings = 5,
            Search = 6,
            Undefined = 7
        }

        public enum KBControlTypeEnum
        {
            DataGridView = 0,
            CheckedListBox = 1,
            ComboBox = 2,
            TextBox = 3
        }

        public static int RecentDocNum = 9;
        
        public enum CopyMode
        {
            Copy = 1,
            CopyWithHeader = 2
        }

        public enum ChartAxisEnum
        {
            XAxis = 0,
            YAxis = 1,
            Both = 2
        }

        public enum CorrelationDataPrepocessType
        {
            Pair = 0,
            None = 1,
            Matrix = 2,
            Undefined = 3
        }

        #region General Common

        /// <summary>
        /// Treats only double and decimal as floating-point types; float (Single) returns false.
        /// </summary>
        public static bool IsFloatType(Type dataType)
        {
            if (dataType == typeof(double) || dataType == typeof(decimal))
                return true;

            return false;
        }

        /// <summary>
        /// Covers double, decimal, and the 16-, 32- and 64-bit signed and unsigned integers. float,
        /// byte and sbyte are not included.
        /// </summary>
        public static bool IsNumericType(Type dataType)
        {
            if (dataType == typeof(double) || dataType == typeof(decimal) || dataType == typeof(ushort) || dataType == typeof(uint) ||
                dataType == typeof(ulong) || dataType == typeof(short) || dataType == typeof(int) || dataType == typeof(long))
                return true;

            return false;
        }

        public static bool IsTextType(Type dataType)
        {
            if (dataType == typeof(string))
                return true;

            return false;
        }

        public static bool IsDateType(Type dataType)
        {
            if (dataType == typeof(DateTime))
                return true;

            return false;
        }

        public static bool IsGuidType(Type dataType)
        {
            if (dataType == typeof(Guid))
                return true;

            return false;
        }

        /// <summary>
        /// Returns a .NET numeric format string. Non-zero magnitudes below 10^-decimalPlace get
        /// scientific format ("E" plus the decimal count); everything else gets "0." followed by
        /// that many zeros. With 2 decimals, 0.005 gives "E2" while 3.14159 and 0 give "0.00"; with
        /// 0 decimals the fixed form is "0.".
        /// </summary>
        public static string FormattedStyle(double value, uint decimalPlace)
        {
            string sqlNumFormat = "";
            double valueNum = Math.Abs(value);
            double smallestValue = 1;
            // Repeated division builds 10^-decimalPlace: for two places, 1 becomes 0.1 and then
            // 0.01.
            for (uint i = 0; i < decimalPlace; i++)
                smallestValue = smallestValue / 10.0;
            if (valueNum > 0 && valueNum < smallestValue)
                sqlNumFormat = "E" + decimalPlace.ToString();
            else
            {
                string decimalsString = "";
                for (uint i = 0; i < decimalPlace; i++)
                    decimalsString += "0";
                sqlNumFormat = "0." + decimalsString;
            }
            return sqlNumFormat;
        }


        /// <summary>
        /// Parses the text with the given culture and returns the date in the current culture's
        /// short date pattern. Null or empty text, a null culture, or text that does not parse come
        /// back unchanged.
        /// </summary>
        public static string ConvertDateString(string sourceTimeString, System.Globalization.CultureInfo culture)
        {
            if (string.IsNullOrEmpty(sourceTimeString) || culture == null)
                return sourceTimeString;

            DateTime aDateTime;
            if (System.DateTime.TryParse(sourceTimeString, culture, System.Globalization.DateTimeStyles.None, out aDateTime))
                return aDateTime.ToShortDateString();
            else
                return sourceTimeString;
        }
        #endregion
        #region DataTable

        /// <summary>
        /// Lists the column names for a view option, always skipping Id and Level. TextOnly keeps
        /// string columns; NonText keeps non-string columns plus Name, even though Name holds text;
        /// All keeps every remaining column. A null table gives an empty list.
        /// </summary>
        public static List<string> GetColumnListBasedOnViewOption(DataTable dt, DataGridViewOption dataGridViewOption)
        {
            List<string> columnNameList = new List<string>();
            if (dt == null)
                return columnNameList;

            foreach (DataColumn column in dt.Columns)
            {
                if (column.ColumnName == "Id" || column.ColumnName == "Level")
                    continue;
                if (dataGridViewOption == DataGridViewOption.All)
                    columnNameList.Add(column.ColumnName);
                else if (dataGridViewOption == DataGridViewOption.TextOnly && IsTextType(column.DataType))
                    columnNameList.Add(column.ColumnName);
                else if ((dataGridViewOption == DataGridViewOption.NonText) && (column.ColumnName == "Name" || (!IsTextType(column.DataType))))
                    columnNameList.Add(column.ColumnName);
            }
            return columnNameList;
        }

        /// <summary>
        /// Applies the home tab's view option and then removes the hidden columns, so the result
        /// matches the columns the grid shows.
        /// </summary>
        public static List<string> GetNonHiddenColumnList(DataTable dt)
        {
            List<string> columnNameList = GetColumnListBasedOnViewOption(dt, ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption);
            if (columnNameList.Count == 0)
                return columnNameList;

            foreach (string hiddenColumnName in ApplicationSpace.Workspace.RibbonBarHomeTabOptions.HiddenColumnList)
                columnNameList.Remove(hiddenColumnName);
            return columnNameList;
        }

        /// <summary>
        /// Keeps the shown double or decimal columns that have no null cells and whose values are
        /// not all zero. For a table with no rows, All is vacuously true, so its columns are left
        /// out.
        /// </summary>
        public static List<string> GetCompletedNonZeroNumericColumnList(DataTable dt)
        {
            List<string> nonZeroNumericColumnNameList = new List<string>();
            List<string> nonHiddenColumnNameList = GetNonHiddenColumnList(dt);
            if (nonHiddenColumnNameList.Count == 0)
                return nonZeroNumericColumnNameList;

            foreach (DataColumn column in dt.Columns)
            {
                if (!nonHiddenColumnNameList.Contains(column.ColumnName))
                    continue;
                bool anyNull = dt.Rows.OfType<DataRow>().Any(r => r.IsNull(column));
                if (IsFloatType(column.DataType) && !anyNull)
                {
                    if (!dt.Rows.OfType<DataRow>().All(r => Convert.ToDouble(r[column]) == 0))
                        nonZeroNumericColumnNameList.Add(column.ColumnName);
                }
            }
            return nonZeroNumericColumnNameList;
        }

        /// <summary>
        /// Works like the non-zero variant without the zero test. A column of a table with no rows
        /// passes, because it has no null cells.
        /// </summary>
        public static List<string> GetCompletedNumericColumnList(DataTable dt)
        {
            List<string> numericColumnNameList = new List<string>();
            List<string> nonHiddenColumnNameList = GetNonHiddenColumnList(dt);
            if (nonHiddenColumnNameList.Count == 0)
                return numericColumnNameList;

            foreach (DataColumn column in dt.Columns)
            {
                if (!nonHiddenColumnNameList.Contains(column.ColumnName))
                    continue;
                bool anyNull = dt.Rows.OfType<DataRow>().Any(r => r.IsNull(column));
                if (IsFloatType(column.DataType) && !anyNull)
                    numericColumnNameList.Add(column.ColumnName);
            }
            return numericColumnNameList;
        }

        /// <summary>
        /// Compares with ignoreCase set to true, so 'Cost' matches 'COST'. A null list or a null
        /// search string gives false.
        /// </summary>
        public static bool ListContainsInCaseSensitive(List<string> list, string searchString)
        {
            if (list == null || searchString == null)
                return false;
            foreach (string stringInList in list)
            {
                if (String.Compare(stringInList, searchString, true) == 0)
                    return true;
            }
            return false;
        }
        #endregion
        #region Statistics
        /// <summary>
        /// Returns 0 for null or empty input and the single value for a one-element array.
        /// Otherwise it returns the middle value of a sorted copy, averaging the two middle values
        /// when the count is even: [3,1,2,4] sorts to 1,2,3,4 and gives (2+3)/2 = 2.5, while
        /// [5,1,3] gives 3.
        /// </summary>
        public static double GetMedianValue(double[] values)
        {
            //must have at least 1 item
            double medianResult = 0;
            if (values == null)
                return medianResult;

            int numberCount = values.Count();
            if (numberCount == 0)
                return medianResult;

            if (numberCount == 1)
            {
                medianResult = values[0];
                return medianResult;
            }

            //must be sorted
            double[] sortedValues = new double[numberCount];
            // Sorting a copy leaves the caller's array in its original order.
            values.CopyTo(sortedValues, 0);
            Array.Sort(sortedValues);
            int halfIndex;
            if (numberCount % 2 == 0)
            {
                halfIndex = numberCount / 2 - 1;
                medianResult = (sortedValues[halfIndex] + sortedValues[halfIndex + 1]) / 2.0;
            }
            else
            {
                halfIndex = (numberCount - 1) / 2;
                medianResult = (sortedValues[halfIndex]);
            }
            return medianResult;
        }
        #endregion
        #region XML
        /// <summary>
        /// Writes one element unless the writer, name or value is missing. A Guid is written as its
        /// string form, DateTime.MinValue counts as no date and is skipped, and other dates become
        /// yyyy-MM-dd text. Any other value is written by WriteValue in XML formatting.
        /// </summary>
        public static void WriteXMLElementValue(XmlWriter writer, string elementName, object elementValue)
        {
            if (writer == null || string.IsNullOrEmpty(elementName) || elementValue == null)
                return;

            if (elementValue.GetType() == typeof(Guid))
                elementValue = elementValue.ToString();
            else if (elementValue.GetType() == typeof(DateTime))
            {
                DateTime tempDateTime = (DateTime)elementValue;
                if (tempDateTime == DateTime.MinValue)
                    return;
                elementValue = tempDateTime.ToString("yyyy-MM-dd");
            }
            writer.WriteStartElement(elementName);
            writer.WriteValue(elementValue);
            writer.WriteEndElement();
        }
        #endregion
        #region DataGridView

        /// <summary>
        /// Right-aligns every non-null cell in numeric columns. For double and decimal columns,
        /// each cell also gets a format that FormattedStyle chooses from that cell's value and the
        /// application's Decimal option, so very small values appear in scientific notation.
        /// </summary>
        public static void ApplyDataFormat(DataGridView dgv, uint decimalPlace)
        {
            foreach (DataGridViewColumn col in dgv.Columns)
            {
                if (IsNumericType(col.ValueType))
                {
                    foreach(DataGridViewRow row in dgv.Rows)
                    {
                        DataGridViewCell dgvc = row.Cells[col.Index];
                        if (dgvc.Value == System.DBNull.Value || dgvc.Value == null)
                            continue;
                        dgvc.Style.Alignment = DataGridViewContentAlignment.MiddleRight;
                        double tempNum;
                        if (IsFloatType(col.ValueType) && Double.TryParse(dgvc.Value.ToString(), out tempNum))
                            dgvc.Style.Format = FormattedStyle(tempNum, ApplicationSpace.ApplicationOptions.Decimal);
                    }
                }
            }
        }

        /// <summary>
        /// Applies the same formatting to a tree grid: to each root node and, through
        /// SetNodeValueFormat, to all of its descendants.
        /// </summary>
        public static void ApplyDataFormat(TreeGridView tgv, uint decimalPlace)
        {
            foreach (DataGridViewColumn col in tgv.Columns)
            {
                if (IsNumericType(col.ValueType))
                {
                    foreach (TreeGridNode node in tgv.Nodes)
                        SetNodeValueFormat(node, col);
                }
            }
        }

        /// <summary>
        /// Depth-first: a node's children are formatted before the node itself, and null or DBNull
        /// cells are left unchanged.
        /// </summary>
        private static void SetNodeValueFormat(TreeGridNode node, DataGridViewColumn col)
        {
            if (node.HasChildren)
            {
                foreach (TreeGridNode tempNode in node.Nodes)
                    SetNodeValueFormat(tempNode, col);
            }
            DataGridViewCell dgvc = node.Cells[col.Index];
            if (dgvc.Value == System.DBNull.Value || dgvc.Value == null)
                return;
            dgvc.Style.Alignment = DataGridViewContentAlignment.MiddleRight;
            double tempNum;
            if (IsFloatType(col.ValueType) && Double.TryParse(dgvc.Value.ToString(), out tempNum))
                dgvc.Style.Format = FormattedStyle(tempNum, ApplicationSpace.ApplicationOptions.Decimal);
        }
        #endregion
        #region File
        public static string GetTempPath()
        {
            return Path.GetTempPath();
        }

        /// <summary>
        /// Plain concatenation: the folder must already end with a separator, and the result always
        /// ends with a backslash, so "data\" and "kb" give "data\kb\".
        /// </summary>
        public static string GetFullPath(string folderPath, string fileName)
        {
            return folderPath + fileName + "\\";
        }

        public static string GetKBControlFileName(KBFileTagEnum kbFileTagEnum)
        {
            string fileName = "";
            if (KbFileNamesDict.ContainsKey(kbFileTagEnum))
                fileName = KbFileNamesDict[kbFileTagEnum];
            return fileName;
        }

        /// <summary>
        /// Deletes every character that is invalid in a file name or in a path, which includes
        /// directory separators, so a full path collapses into a single name; on Windows,
        /// "a/b:c.txt" becomes "abc.txt".
        /// </summary>
        public static string RemoveInvalidPathCharaters(string path)
        {
            string returnPath = path;
            string regexSearch = new string(Path.GetInvalidFileNameChars()) + new string(Path.GetInvalidPathChars());
            for (int i = 0; i < regexSearch.Length; i++)
            {
                char invalidCharater = regexSearch[i];
                returnPath = returnPath.Replace(invalidCharater.ToString(), "");
            }
            return returnPath;
        }
        #endregion
        #region Form
        /// <summary>
        /// Returns the first open form whose Name contains formName as a case-sensitive substring,
        /// or null when there is none.
        /// </summary>
        public static Form GetOpenedForm(string formName)
        {
            foreach (Form form in Application.OpenForms)
                if (form.Name.IndexOf(formName) >= 0)
                    return form;

            return null;
        }

        /// <summary>
        /// Forms whose Name matches exactly are collected first and closed afterwards. Closing a
        /// form removes it from Application.OpenForms, which would disturb a loop still enumerating
        /// that collection.
        /// </summary>
        public static void CloseOpenForms(string formName)
        {
            List<Form> openForms = new List<Form>();
            foreach (Form form in Application.OpenForms)
            {
                if (form.Name == formName)
                    openForms.Add(form);
            }
            foreach (Form form in openForms)
            {
                form.Close();
            }
        }
        #endregion
        #region Xml

        /// <summary>
        /// Thin wrapper around SelectSingleNode; a null parent node throws instead of returning
        /// null.
        /// </summary>
        public static XmlNode GetSingleNode(XmlNode parentNode, string nodePath)
        {
            XmlNode singleNode = parentNode.SelectSingleNode(nodePath);
            return singleNode;
        }

        /// <summary>
        /// A missing node reads as empty text, and the typed readers below turn that into their
        /// default values.
        /// </summary>
        public static string GetNodeTextValue(XmlNode node)
        {
            if (node != null)
                return node.InnerText;
            else
                return string.Empty;
        }

        /// <summary>
        /// Missing or unparsable text gives 0. Parsing uses NumberStyles.Any and the invariant
        /// culture, so "1,234.5" reads as 1234.5.
        /// </summary>
        public static double GetNodeDoubleValue(XmlNode node)
        {
            double returnDouble = 0;
            if (!Double.TryParse(GetNodeTextValue(node), NumberStyles.Any, CultureInfo.InvariantCulture, out returnDouble))
                returnDouble = 0;

            return returnDouble;
        }

        /// <summary>
        /// Same pattern for long. NumberStyles.Any lets "1,000" parse, but a value with a non-zero
        /// fraction such as "2.5" fails and gives 0.
        /// </summary>
        public static long GetNodeLongValue(XmlNode node)
        {
            long returnValue = 0;
            if (!Int64.TryParse(GetNodeTextValue(node), NumberStyles.Any, CultureInfo.InvariantCulture, out returnValue))
                returnValue = 0;

            return returnValue;
        }

        public static int GetNodeIntValue(XmlNode node)
        {
            int returnValue = 0;
            if (!int.TryParse(GetNodeTextValue(node), NumberStyles.Any, CultureInfo.InvariantCulture, out returnValue))
                returnValue = 0;

            return returnValue;
        }

        /// <summary>
        /// Missing or unparsable text gives DateTime.MinValue, the same value that
        /// WriteXMLElementValue skips when writing.
        /// </summary>
        public static DateTime GetNodeDateValue(XmlNode node)
        {
            DateTime returnDateTime = DateTime.MinValue;
            string textDate = GetNodeTextValue(node);
            if (!DateTime.TryParse(textDate, out returnDateTime))
                returnDateTime = DateTime.MinValue;
            else
                returnDateTime = DateTime.ParseExact(textDate, "yyyy-MM-dd", CultureInfo.InvariantCulture);
            return returnDateTime;
        }

        /// <summary>
        /// Boolean.TryParse accepts "True" and "False" in any letter case, with surrounding
        /// whitespace. Anything else, including "1", gives false.
        /// </summary>
        public static bool GetNodeBooleanValue(XmlNode node)
        {
            bool returnBool = false;
            if (!Boolean.TryParse(GetNodeTextValue(node), out returnBool))
                returnBool = false;

            return returnBool;
        }

        /// <summary>
        /// Each *FromPath helper takes the first node that matches the XPath under the parent and
        /// converts it with the matching reader, so a missing node yields that reader's default.
        /// </summary>
        public static string GetNodeTextValueFromPath(XmlNode parentNode, string nodePath)
        {
            return GetNodeTextValue(GetSingleNode(parentNode, nodePath));
        }

        public static double GetNodeDoubleValueFromPath(XmlNode parentNode, string nodePath)
        {
            return GetNodeDoubleValue(GetSingleNode(parentNode, nodePath));
        }

        public static long GetNodeLongValueFromPath(XmlNode parentNode, string nodePath)
        {
            return GetNodeLongValue(GetSingleNode(parentNode, nodePath));
        }

        public static int GetNodeIntValueFromPath(XmlNode parentNode, string nodePath)
        {
            return GetNodeIntValue(GetSingleNode(parentNode, nodePath));
        }

        public static DateTime GetNodeDateValueFromPath(XmlNode parentNode, string nodePath)
        {
            return GetNodeDateValue(GetSingleNode(parentNode, nodePath));
        }

        public static bool GetNodeBooleanValueFromPath(XmlNode parentNode, string nodePath)
        {
            return GetNodeBooleanValue(GetSingleNode(parentNode, nodePath));
        }

        /// <summary>
        /// Returns null, not empty text, when the attribute is absent.
        /// </summary>
        public static string GetAttributeValue(XmlNode node, string attributeName)
        {
            string value = null;
            if (node.Attributes[attributeName] != null)
                value = node.Attributes[attributeName].Value;
            return value;
        }
        #endregion
        #region DataGridView

        /// <summary>
        /// Compares names with ordinal equality, so 'Cost' and 'cost' count as different names.
        /// </summary>
        public static bool HasSameColumnNameCS(DataTable dt, string columnName)
        {
            if (dt == null || string.IsNullOrEmpty(columnName))
                return false;

            foreach (DataColumn col in dt.Columns)
            {
                if (col.ColumnName == columnName)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Sets a flag to true when all selected cells share one row, or one column. It never sets
        /// a flag to false, so callers must initialize both; with no selection, both keep the
        /// values passed in.
        /// </summary>
        public static void SameRowColumn(DataGridView dgv, ref bool sameRowSelected, ref bool sameColumnSelected)
        {
            List<int> rowIndexList = new List<int>();
            List<int> colIndexList = new List<int>();
            foreach (DataGridViewCell selectedCell in dgv.SelectedCells)
            {
                rowIndexList.Add(selectedCell.RowIndex);
                colIndexList.Add(selectedCell.ColumnIndex);
            }

            if (rowIndexList.Distinct().ToList().Count == 1)
                sameRowSelected = true;
            if (colIndexList.Distinct().ToList().Count == 1)
                sameColumnSelected = true;
        }
        #endregion
        #region KryptonChart
        /// <summary>
        /// Renders the chart as a bitmap into memory and puts a Bitmap built from that stream on
        /// the clipboard. The stream is disposed only after SetImage has received the image.
        /// </summary>
        public static void CopyChartToClipboard(Chart chart)
        {
            using (var memoryStream = new MemoryStream())
            {
                chart.SaveImage(memoryStream, ChartImageFormat.Bmp);
                Clipboard.SetImage(new Bitmap(memoryStream));
            }
        }
        #endregion
        #region DataGridView
        /// <summary>
        /// Sets the grid's copy mode, which stays set on the grid afterwards, and puts the selected
        /// content on the clipboard. GetClipboardContent returns null when nothing is selected or
        /// copying is disabled, and in that case the clipboard is left alone.
        /// </summary>
        public static void CopyDataGridViewToClipboard(DataGridView dgv, DataGridViewClipboardCopyMode copyMode)
        {
            if (dgv == null)
                return;

            dgv.ClipboardCopyMode = copyMode;
            DataObject tempClipboardContent = dgv.GetClipboardContent();

            if (tempClipboardContent != null)
                Clipboard.SetDataObject(tempClipboardContent);
        }

        /// <summary>
        /// Maps the option text "Copy" to copying without headers and "CopyWithHeader" to copying
        /// with headers; any other text disables copying.
        /// </summary>
        public static DataGridViewClipboardCopyMode GetCopyModeFromOption()
        {
            DataGridViewClipboardCopyMode copyMode = DataGridViewClipboardCopyMode.Disable;
            if (ApplicationSpace.ApplicationOptions.CurrentCopyMode == "Copy")
                copyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            else if (ApplicationSpace.ApplicationOptions.CurrentCopyMode == "CopyWithHeader")
                copyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText;
            return copyMode;
        }

        /// <summary>
        /// Out-of-range indices, negative ones included, do nothing. The grid is focused first.
        /// Without Shift the existing selection is cleared, so only this cell ends up selected;
        /// with Shift the cell is added to the selection.
        /// </summary>
        public static void SelectDataGridViewCell(DataGridView dgv, int rowIndex, int columnIndex, bool holdingShift = false)
        {
            if (dgv == null || rowIndex >= dgv.Rows.Count || columnIndex >= dgv.Columns.Count || rowIndex < 0 || columnIndex < 0)
                return;
            dgv.Select();
            if (!holdingShift)
                dgv.ClearSelection();
            dgv.Rows[rowIndex].Cells[columnIndex].Selected = true;
        }

        /// <summary>
        /// Deselects this column's cell in every row of its grid; a null column does nothing.
        /// </summary>
        public static void ClearColumnHighlightCells(DataGridViewColumn col)
        {
            if (col == null)
                return;

            foreach (DataGridViewRow highlightedRow in col.DataGridView.Rows)
                highlightedRow.Cells[col.Name].Selected = false;
        }
        #endregion
        #region DataRow
        /// <summary>
        /// Returns null for a null table, an empty expression, or an expression that
        /// DataTable.Select rejects. A valid filter that matches nothing gives an empty array, so
        /// callers can tell these cases apart.
        /// </summary>
        public static DataRow[] GetDataRows(DataTable dt, string expression)
        {
            DataRow[] drs = null;
            if (dt == null || string.IsNullOrEmpty(expression))
                return drs;

            try
            {
                drs = dt.Select(expression);
            }
            catch (Exception)
            {
                drs = null;
            }
            return drs;
        }
        #endregion
        #region ComboBox
        /// <summary>
        /// Returns the pixel width of the widest item text, measured in the combo's font, or 0 when
        /// there are no items. No padding is added for a scroll bar.
        /// </summary>
        public static int DropDownWidth(ComboBox myCombo)
        {
            int maxLength = 0;
            int currentLength = 0;
            foreach (Object obj in myCombo.Items)
            {
                currentLength = TextRenderer.MeasureText(obj.ToString(), myCombo.Font).Width;
                if (currentLength > maxLength)
                    maxLength = currentLength;
            }

            return maxLength;
        }
        #endregion
        #region Charts
        /// <summary>
        /// Only the first chart area is reset. Each ZoomReset call undoes one zoom level, so each
        /// axis loops until IsZoomed is false.
        /// </summary>
        public static void ResetChart(Chart chart)
        {
            if (chart == null || chart.ChartAreas.Count == 0)
                return;
            var axisX = chart.ChartAreas[0].AxisX;
            var axisY = chart.ChartAreas[0].AxisY;
            while (axisX.ScaleView.IsZoomed)
                axisX.ScaleView.ZoomReset(); // unzoom in the x axis
            while (axisY.ScaleView.IsZoomed)
                axisY.ScaleView.ZoomReset(); // unzoom in the y axis
        }
        #endregion
        #region Screen
        /// <summary>
        /// True when the rectangle overlaps the working area of any screen; the working area leaves
        /// out the taskbar.
        /// </summary>
        public static bool IsVisibleOnAnyScreen(Rectangle rect)
        {
            foreach (Screen screen in Screen.AllScreens)
            {
                if (screen.WorkingArea.IntersectsWith(rect))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the screen marked as primary, or null if no screen is.
        /// </summary>
        public static Screen GetPrimaryScreen()
        {
            foreach (Screen screen in Screen.AllScreens)
            {
                if (screen.Primary)
                    return screen;
            }
            return null;
        }
        #endregion
        #region DataGridView
        /// <summary>
        /// Returns the first row whose cell in the named column has exactly the text rowName. It
        /// returns null for missing arguments, an unknown column, or no match.
        /// </summary>
        public static DataGridViewRow GetRow(DataGridView kdgv, string columnName, string rowName)
        {
            if (kdgv == null || string.IsNullOrEmpty(columnName) || string.IsNullOrEmpty(rowName))
                return null;

            if (!kdgv.Columns.Contains(columnName))
                return null;

            foreach (DataGridViewRow row in kdgv.Rows)
            {
                if (row.Cells[columnName].Value.ToString() == rowName)
                    return row;
            }
            return null;
        }
        #endregion
        #region SpreadsheetGear
        /// <summary>
        /// Pastes the table, with its header row, at the range; a null range does nothing.
        /// </summary>
        public static void DataTableToExcelWorksheet(DataTable dt, IRange range)
        {
            if (range == null)
                return;

            range.CopyFromDataTable(dt, SetDataFlags.None);
        }

        /// <summary>
        /// Creates a new workbook, renames its Sheet1 to the table's name, writes the table with
        /// headers at A1, fits the used columns to their content and saves the workbook as .xlsx.
        /// The table name must therefore be a valid worksheet name.
        /// </summary>
        public static void DataTableToExcelFile(DataTable dt, string excelFilePath)
        {
            IWorkbook workbook = Factory.GetWorkbook();
            IWorksheet worksheet = workbook.Worksheets["Sheet1"];
            worksheet.Name = dt.TableName;
            worksheet.Cells["A1"].CopyFromDataTable(dt, SetDataFlags.None);
            worksheet.UsedRange.Columns.AutoFit();
            workbook.SaveAs(excelFilePath, FileFormat.OpenXMLWorkbook);
            workbook.Close();
        }

        /// <summary>
        /// Returns null when the file is missing or yields no data set. Otherwise it returns a copy
        /// of the table whose name matches worksheetName, or an empty table when none matches. The
        /// workbook is opened with the invariant culture, and cells are read as formatted text.
        /// </summary>
        public static DataTable DataTableFromExcelFile(string excelFile, string worksheetName)
        {
            DataTable dt = new DataTable();
            if (!File.Exists(excelFile))
                return null;
            IWorkbook wb = Factory.GetWorkbook(excelFile, CultureInfo.InvariantCulture);
            DataSet ds = wb.GetDataSet(GetDataFlags.FormattedText);
            if (ds == null)
                return null;
            foreach (DataTable tempDt in ds.Tables)
            {
                if (tempDt.TableName == worksheetName)
                {
                    dt = tempDt.Copy();
                    break;
                }
            }
            return dt;
        }
        #endregion
        #region DataTable / DataView
        /// <summary>
        /// Returns a new table sorted by colName in ASC or DESC order, or null for missing
        /// arguments or any other direction text. As a side effect, the input's DefaultView.Sort is
        /// changed. If sorting throws, for example because the column is unknown, the original
        /// table is returned unsorted.
        /// </summary>
        public static DataTable SortDataTable(DataTable dt, string colName, string direction)
        {
            DataTable sortedTable = null;
            //ASC or DESC
            try
            {
                if (dt == null || string.IsNullOrEmpty(colName) || string.IsNullOrEmpty(direction))
                    return sortedTable;

                if (direction != "ASC" && direction != "DESC")
                    return sortedTable;

                dt.DefaultView.Sort = colName + " " + direction;
                sortedTable = dt.DefaultView.ToTable();
            }
            catch (Exception)
            {
                sortedTable = dt;
            }
            return sortedTable;
        }
        #endregion
        #region DataGridView

        /// <summary>
        /// Binds a table to a grid. Up to 655 columns it uses ordinary data binding. With 656
        /// columns at the default fill weight of 100, the total would be 65,600, above the 65,535
        /// total fill weight a DataGridView accepts. Above 655 columns, the columns are therefore
        /// built by hand with FillWeight 65535 / columnCount (65 each for 1,000 columns), and rows
        /// are added as unbound cells.
        /// </summary>
        public static void SetLargeDataSourceToDataTable(DataGridView dgv, DataTable dt)
        {
            if (dgv == null)
                return;

            // The old source is removed first, so a null table or one without columns leaves the
            // grid unbound.
            dgv.DataSource = null;
            if (dt == null)
                return;

            int columnCount = dt.Columns.Count;
            if (columnCount == 0)
                return;

            int largeRowCount = dt.Rows.Count;
            int columnMaxValue = 65535;
            int halfColumnNumber = 100;//minimum requirement
            if ((columnCount * halfColumnNumber) > columnMaxValue)
            {
                // Auto-generation is turned off while the columns are added by hand and turned
                // back on at the end for later bindings.
                dgv.AutoGenerateColumns = false;
                for (int i = 0; i < columnCount; i++)
                {
                    DataColumn dc = dt.Columns[i];
                    DataGridViewColumn dgvc = new DataGridViewTextBoxColumn();
                    dgvc.Name = dc.ColumnName;
                    dgvc.DataPropertyName = dc.ColumnName;
                    dgvc.HeaderText = dc.ColumnName;
                    dgvc.FillWeight = columnMaxValue / columnCount;
                    int actualIndex = dgv.Columns.Add(dgvc);
                    // ValueType is copied from the DataColumn so that helpers such as
                    // ApplyDataFormat can recognize numeric columns in the unbound grid.
                    dgv.Columns[actualIndex].ValueType = dc.DataType;
                }

                // All rows are built first and added in a single AddRange call rather than one Add
                // per row.
                DataGridViewRow[] rows = new DataGridViewRow[largeRowCount];
                for (int i = 0; i < largeRowCount; i++)
                {
                    DataGridViewRow row = new DataGridViewRow();
                    for (int j = 0; j < columnCount; j++)
                        row.Cells.Add(new DataGridViewTextBoxCell() { Value = dt.Rows[i][j] });

                    rows[i] = row;
                }
                dgv.Rows.AddRange(rows);

                dgv.AutoGenerateColumns = true;
            }
            else
            {
                dgv.DataSource = dt;
            }
        }
        #endregion
        #region WPF
        /// <summary>
        /// Applies the control template to each root item and its direct children, two levels only,
        /// and then refreshes the items. Until a template has been applied, its named parts do not
        /// exist in the visual tree, so GetChildControl cannot find them.
        /// </summary>
        public static void WPFTreeViewApplyTemplate(System.Windows.Controls.TreeView treeView)
        {
            foreach (System.Windows.Controls.TreeViewItem rootItem in treeView.Items)
            {
                rootItem.ApplyTemplate();
                foreach (System.Windows.Controls.TreeViewItem childItem1 in rootItem.Items)
                    childItem1.ApplyTemplate();
            }
            treeView.Items.Refresh();
        }

        /// <summary>
        /// Searches the visual tree depth-first and returns the first FrameworkElement, in child
        /// order, whose Name equals childName. It returns null when nothing matches or the parent
        /// is null.
        /// </summary>
        public static System.Windows.UIElement GetChildControl(System.Windows.DependencyObject parentObject, string childName)
        {
            System.Windows.UIElement control = null;
            if (parentObject != null)
            {
                int children = System.Windows.Media.VisualTreeHelper.GetChildrenCount(parentObject);
                for (int i = 0; i < children; i++)
                {
                    System.Windows.DependencyObject childDependencyObject = System.Windows.Media.VisualTreeHelper.GetChild(parentObject, i);
                    if ((childDependencyObject is System.Windows.FrameworkElement) && (((System.Windows.FrameworkElement)childDependencyObject).Name == childName))
                    {
                        control = childDependencyObject as System.Windows.UIElement;
                        break;
                    }
                    else
                    {
                        control = GetChildControl(childDependencyObject, childName);
                        if (control != null)
                            break;
                    }
                }
            }
            return control;
        }

        /// <summary>
        /// These typed lookups cast directly, so an element found by name but of a different
        /// control type throws InvalidCastException; an element that is not found gives null.
        /// </summary>
        public static System.Windows.Controls.Button GetButtonControl(System.Windows.Controls.TreeViewItem item, string buttonName)
        {
            System.Windows.UIElement control = GetChildControl(item, buttonName);
            if (control != null)
                return (System.Windows.Controls.Button)control;
            else
                return null;
        }

        public static System.Windows.Controls.CheckBox GetCheckBoxControl(System.Windows.Controls.TreeViewItem item, string checkBoxControlName)
        {
            System.Windows.UIElement control = GetChildControl(item, checkBoxControlName);
            if (control != null)
                return (System.Windows.Controls.CheckBox)control;
            else
                return null;
        }

        public static System.Windows.Controls.TextBox GetTextBoxControl(System.Windows.Controls.TreeViewItem item, string textBoxControlName)
        {
            System.Windows.UIElement control = GetChildControl(item, textBoxControlName);
            if (control != null)
                return (System.Windows.Controls.TextBox)control;
            else
                return null;
        }

        /// <summary>
        /// Date fields are looked up as TextBox controls.
        /// </summary>
        public static System.Windows.Controls.TextBox GetDateControl(System.Windows.Controls.TreeViewItem item, string dateControlName)
        {
            System.Windows.UIElement control = GetChildControl(item, dateControlName);
            if (control != null)
                return (System.Windows.Controls.TextBox)control;
            else
                return null;
        }

        public static System.Windows.Controls.TextBlock GetTextBlockControl(System.Windows.Controls.TreeViewItem item, string textBlockControlName)
        {
            System.Windows.UIElement control = GetChildControl(item, textBlockControlName);
            if (control != null)
                return (System.Windows.Controls.TextBlock)control;
            else
                return null;
        }
        #endregion
        #region EvroRix

        /// <summary>
        /// Filters the project's IndependentVariableToCheckList by the checked flag of the named
        /// finder, which must be "Curve Finder", "MultiCurve Finder" or "Dependency Finder"; any
        /// other name gives an empty list. Every listed name needs an entry in
        /// ColumnCheckedStateInFindersDict, or the lookup throws.
        /// </summary>
        public static List<string> GetIndependentVariableToCheckList(string finderName)
        {
            List<string> returnList = new List<string>();
            if (string.IsNullOrEmpty(finderName))
                return returnList;

            foreach (string name in ApplicationSpace.Workspace.Project.IndependentVariableToCheckList)
            {
                GlobalDefinitions.ColumnCheckedStateInFinders cs = ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict[name];
                switch (finderName)
                {
                    case "Curve Finder": if (!cs.CheckedInCurveFinder) continue; returnList.Add(name); break;
                    case "MultiCurve Finder": if (!cs.CheckedInMultiCurveFinder) continue; returnList.Add(name); break;
                    case "Dependency Finder": if (cs.CheckedInDependencyFinder) returnList.Add(name); break;
                    default: break;
                }
            }

            return returnList;
        }

        /// <summary>
        /// Returns the shown double or decimal columns that have no nulls and more than one
        /// distinct value. Distinct values are counted through the table's DefaultView, so any row
        /// filter on that view limits which rows are counted. A column with no rows has zero
        /// distinct values and is kept.
        /// </summary>
        public static List<string> RebuildCompletedNotAllSameNumericColumnList(DataTable dt)
        {
            List<string> completedNotAllSameNumericColumnList = new List<string>();
            if (ApplicationSpace.Workspace == null)
                return completedNotAllSameNumericColumnList;

            var nonHiddenColumnNameList = GetNonHiddenColumnList(dt);
            if (nonHiddenColumnNameList.Count == 0)
                return completedNotAllSameNumericColumnList;

            foreach (DataColumn column in dt.Columns)
            {
                if (!nonHiddenColumnNameList.Contains(column.ColumnName))
                    continue;
                bool anyNull = dt.Rows.OfType<DataRow>().Any(r => r.IsNull(column));
                if (IsFloatType(column.DataType) && !anyNull)
                {
                    string columnName = column.ColumnName;
                    DataView dv = dt.DefaultView;
                    DataTable checkAllSameDT = dv.ToTable(true, new string[] { columnName });
                    int uniqueValueCount = checkAllSameDT.Rows.Count;
                    if (uniqueValueCount != 1)
                        completedNotAllSameNumericColumnList.Add(columnName);
                }
            }
            return completedNotAllSameNumericColumnList;
        }

        /// <summary>
        /// Replaces the project's NumericColumnList with the shown double or decimal columns.
        /// Unlike the "completed" lists, columns with null cells are included.
        /// </summary>
        public static void RebuildNumericColumnList(DataTable dt)
        {
            if (ApplicationSpace.Workspace == null)
                return;

            ApplicationSpace.Workspace.Project.NumericColumnList.Clear();

            List<string> nonHiddenColumnNameList = GetNonHiddenColumnList(dt);
            if (nonHiddenColumnNameList.Count == 0)
                return;

            foreach (DataColumn column in dt.Columns)
            {
                if (!nonHiddenColumnNameList.Contains(column.ColumnName))
                    continue;

                if (IsFloatType(column.DataType))
                {
                    ApplicationSpace.Workspace.Project.NumericColumnList.Add(column.ColumnName);
                }
            }
        }

        /// <summary>
        /// Rebuilds the project's independent variable list. It clears the list first, then stops
        /// if there is no grid data or the selected column has no check-state entry. Otherwise it
        /// deletes check-state entries for columns no longer in
        /// CompletedNotAllSameNumericColumnList, then lists every remaining column except the
        /// selected one, in sorted order.
        /// </summary>
        public static void RebuildIndependentVariableList()
        {
            if (ApplicationSpace.Workspace == null)
                return;

            ApplicationSpace.Workspace.Project.IndependentVariableToCheckList.Clear();
            if (ApplicationSpace.Workspace.DataGridDataTable == null || !ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict.ContainsKey(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName))
                return;

            // The keys are copied into a separate list because entries are removed from the
            // dictionary inside the loop.
            var tempDictKeysList = new List<string>(ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict.Keys);
            foreach (string name in tempDictKeysList)
            {
                if (!ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList.Contains(name))
                    ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict.Remove(name);
            }

            foreach (var pair in ApplicationSpace.Workspace.ColumnCheckedStateInFindersDict)
            {
                string independentVariableName = pair.Key;
                if (independentVariableName != ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName)
                    ApplicationSpace.Workspace.Project.IndependentVariableToCheckList.Add(independentVariableName);
            }
            ApplicationSpace.Workspace.Project.IndependentVariableToCheckList.Sort();
        }

        public static bool CanCreateFindingOnDependentVariableColumn()
        {
            //1st condition
            if (ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList == null)
                return false;
            //2nd condition
            //has to have a selected column
            if (string.IsNullOrWhiteSpace(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName))
                return false;
            //3rd condition
            //has to be in ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList
            if (!ApplicationSpace.Workspace.Project.CompletedNotAllSameNumericColumnList.Contains(ApplicationSpace.Workspace.RibbonBarHomeTabOptions.SelectedColumnName))
                return false;
            return true;
        }

        /// <summary>
        /// Gives every grid found in the control the List style, except the grid whose name matches
        /// excludedDGV, which gets the Sheet style and left-aligned headers.
        /// </summary>
        public static void SetDataGridViewControlGridStylesInSingleControl(Control control, DataGridView excludedDGV)
        {
            foreach (KryptonDataGridView kdgv in GetChildrenControls(control, typeof(DataGridView)))
            {
                if (kdgv.Name != excludedDGV.Name)
                {
                    kdgv.GridStyles.Style = DataGridViewStyle.List;
                    continue;
                }
                kdgv.GridStyles.Style = DataGridViewStyle.Sheet;
                kdgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
                if (kdgv.Visible)
                {
                    // The selected cells are copied before ClearSelection, which would otherwise
                    // empty SelectedCells, and are then selected again.
                    List<DataGridViewCell> selectedCells = new List<DataGridViewCell>();
                    foreach (DataGridViewCell cell in kdgv.SelectedCells)
                        selectedCells.Add(cell);
                    kdgv.ClearSelection();
                    foreach (DataGridViewCell cell in selectedCells)
                        cell.Selected = true;
                }
            }
        }

        public static void SetDataGridViewControlGridStylesInControls(Control.ControlCollection controls, DataGridView excludedDGV)
        {
            foreach (Control control in controls)
                SetDataGridViewControlGridStylesInSingleControl(control, excludedDGV);
        }

        /// <summary>
        /// Returns every descendant, at any depth, whose exact runtime type equals type, so
        /// subclasses do not match. In the resulting sequence, deeper descendants come before the
        /// direct children.
        /// </summary>
        public static IEnumerable<Control> GetChildrenControls(Control control, Type type)
        {
            IEnumerable<Control> controls = control.Controls.Cast<Control>();
            return controls.SelectMany(ctrl => GetChildrenControls(ctrl, type)).Concat(controls).Where(c => c.GetType() == type);
        }

        /// <summary>
        /// Adds or replaces the grid stored under a control name; a null grid or an empty name does
        /// nothing.
        /// </summary>
        public static void SetLastHighlightedDGV(string controlName, DataGridView dgv)
        {
            if (dgv == null || string.IsNullOrEmpty(controlName))
                return;

            if (ApplicationSpace.Workspace.LastHighlightedDGVInControlsDict.ContainsKey(controlName))
                ApplicationSpace.Workspace.LastHighlightedDGVInControlsDict[controlName] = dgv;
            else
                ApplicationSpace.Workspace.LastHighlightedDGVInControlsDict.Add(controlName, dgv);
        }

        /// <summary>
        /// Stores a default grid for each finder, for the data view and for the two findings grids,
        /// under the control names used as keys in that dictionary.
        /// </summary>
        public static void ResetLastHighlightDGVs()
        {
            SetLastHighlightedDGV("Curve Finder", ApplicationSpace.CurveFinderUserControl.GetStatisticsDataGridView());
            SetLastHighlightedDGV("Dependency Finder", ApplicationSpace.DependencyFinderUserControl.GetStatisticsDataGridView());
            SetLastHighlightedDGV("Distribution Finder", ApplicationSpace.DistributionFinderUserControl.GetStatisticsDataGridView());
            SetLastHighlightedDGV("MultiCurve Finder", ApplicationSpace.MultiCurveFinderUserControl.GetMultiCurveChartUserControl().GetDependentVariableDataGridView());
            SetLastHighlightedDGV("Data", ApplicationSpace.MainDataGridUserControl.GetDataGridView());
            SetLastHighlightedDGV("Findings", ApplicationSpace.OpenFindingsUserControl.GetFindingsDataGridView());
            SetLastHighlightedDGV("FindingContents", ApplicationSpace.OpenFindingsUserControl.GetFindingContentsDataGridView());
        }

        #endregion
        #region AutoCompleteStringCollection
        /// <summary>
        /// Makes the collection match newValues by removing only the strings that newValues lacks
        /// and adding only the new ones, instead of clearing everything. With current items {a,b}
        /// and new values {b,c}, a is removed and c is added. Except also drops duplicates within
        /// newValues.
        /// </summary>
        public static void UpdateAutoCompleteSource(System.Windows.Forms.AutoCompleteStringCollection autoCompleteStringCollection, List<string> newValues)
        {
            string[] arr = new string[autoCompleteStringCollection.Count];
            // The current items are copied into an array so the removals below do not change the
            // sequence being enumerated.
            autoCompleteStringCollection.CopyTo(arr, 0);

            var toRemove = Enumerable.Empty<string>();
            var toAdd = Enumerable.Empty<string>();
            toRemove = arr.Except(newValues);
            toAdd = newValues.Except(arr);
            foreach (string sr in toRemove)
            {
                autoCompleteStringCollection.Remove(sr);
            }
            foreach (string st in toAdd)
            {
                autoCompleteStringCollection.Add(st);
            }
        }
        #endregion
        #region Control key pressed

        /// <summary>
        /// Copies the grid using the copy mode returned by ApplicationOptions.GetCopyMode.
        /// </summary>
        public static void CtrlCPressed(DataGridView dgv)
        {
            CopyDataGridViewToClipboard(dgv, ApplicationSpace.ApplicationOptions.GetCopyMode());
        }
        #endregion

        #region Miscellaneous
        /// <summary>
        /// Returns the text before a single '/', so "3/4" gives "3". Empty text, text without '/',
        /// more than one '/', or a slash at position 0 all give empty text.
        /// </summary>
        public static string GetNumerator(string src)
        {
            string numerator = "";
            if (src.Length == 0)
                return numerator;
            if (src.IndexOf("/") != src.LastIndexOf("/"))
                return numerator;

            int slashIndex = src.IndexOf("/");
            if (slashIndex > 0)
                numerator = src.Substring(0, slashIndex);
            return numerator;
        }

        /// <summary>
        /// Returns the text after a single '/', so "3/4" gives "4". No slash, more than one slash,
        /// or a trailing slash as in "3/" all give empty text.
        /// </summary>
        public static string GetDenominator(string src)
        {
            int index = src.IndexOf("/");
            if (index < 0)
                return "";

            if (index != src.LastIndexOf("/"))
                return "";

            if (src.Length == (index + 1))
                return "";

            return src.Substring(index + 1, src.Length - index - 1);
        }

        /// <summary>
        /// A null value gives empty text; otherwise the number is formatted with the given format
        /// string and culture.
        /// </summary>
        public static string ConvertNullableDoubleToString(double? value, string format, CultureInfo culture)
        {
            string valueString = "";
            if (value != null)
                valueString = ((double)value).ToString(format, culture);
            return valueString;
        }

        /// <summary>
        /// Formats the date with the short date pattern "d" of the given culture; null gives empty
        /// text.
        /// </summary>
        public static string ConvertNullableDateTimeToString(DateTime? value, CultureInfo culture)
        {
            string valueString = "";
            if (value != null)
                valueString = ((DateTime)value).ToString("d", culture);
            return valueString;
        }

        /// <summary>
        /// Parses with an explicit set of styles that allows whitespace, a leading or trailing
        /// sign, a decimal point, thousands separators and an exponent, but not currency symbols or
        /// parentheses. Failure or null input gives null; "1,234.5" with the invariant culture
        /// gives 1234.5.
        /// </summary>
        public static double? ConvertStringToNullableDouble(string doubleString, CultureInfo culture)
        {
            double? returnDouble = null;
            double value = 0;
            if (Double.TryParse(doubleString, NumberStyles.AllowLeadingWhite | NumberStyles.AllowTrailingWhite | NumberStyles.AllowLeadingSign | NumberStyles.AllowTrailingSign | NumberStyles.AllowDecimalPoint | NumberStyles.AllowThousands | NumberStyles.AllowExponent, culture, out value))
                returnDouble = value;
            return returnDouble;
        }

        /// <summary>
        /// Returns null when the text does not parse as a date in the given culture.
        /// </summary>
        public static DateTime? ConvertStringToNullableDateTime(string dateTimeString, CultureInfo culture)
        {
            DateTime? returnDateTime = null;
            DateTime value = DateTime.MinValue;
            if (DateTime.TryParse(dateTimeString, culture, DateTimeStyles.None, out value))
                returnDateTime = value;
            return returnDateTime;
        }

        /// <summary>
        /// Applies the escaping that DataColumn expressions require inside [ ]. Backslashes are
        /// doubled before ']' is escaped, so the backslash added for ']' is not doubled again:
        /// a]b\c becomes a\]b\\c.
        /// </summary>
        public static string EscapeSpecialCharacters(string columnName)
        {
            return columnName.Replace(@"\", @"\\").Replace(@"]", @"\]");
        }

        /// <summary>
        /// True when the text has at least two ';'-separated parts and every part after the first
        /// parses as a number; the first part is not checked. "Normal;10;20" is accepted, while
        /// "Normal" and "Normal;x" are not.
        /// </summary>
        public static bool IsTemporalDataString(string valueString)
        {
            if (string.IsNullOrEmpty(valueString))
                return false;

            string[] temporalDatas = valueString.Split(new[] { ";" }, StringSplitOptions.None);
            if (temporalDatas.Length < 2)
                return false;

            string distribution = temporalDatas[0].Trim();
            for (int i = 1; i < temporalDatas.Length; i++)
            {
                double temporalData = 0;
                if (!Double.TryParse(temporalDatas[i].Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, out temporalData))
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Splits ';'-separated text into an optional leading distribution name, a total and a list
        /// of values. If the first part is numeric, it is the total and the values start at the
        /// second part. Otherwise the first part is the distribution, the second part must be the
        /// total, and the values start at the third. "Normal;100;10;20" gives Normal, 100 and
        /// [10,20]; "100;10;20" gives no name, 100 and [10,20].
        /// </summary>
        public static void ParseTemporalDataString(string valueString, ref string distribution, ref double total, ref List<double> temporalDataList)
        {
            // The outputs are reset first, except total, which keeps the caller's value when no
            // total is found.
            distribution = "";
            temporalDataList.Clear();
            string[] temporalDatas = valueString.Split(new[] { ";" }, StringSplitOptions.None);
            if (temporalDatas.Length < 2)
                return;

            string firstString = temporalDatas[0].Trim();
            string secondString = temporalDatas[1].Trim();
            double outValue;
            bool needSkip = false;
            if (Double.TryParse(firstString, NumberStyles.Any, CultureInfo.InvariantCulture, out outValue))
            {
                total = outValue;
                needSkip = true;
            }
            else
            {
                distribution = firstString;
                if (Double.TryParse(secondString, NumberStyles.Any, CultureInfo.InvariantCulture, out outValue))
                    total = outValue;
                else
                    return;
            }

            int startIndex = 2;
            if (needSkip)
                startIndex = 1;

            for (int i = startIndex; i < temporalDatas.Length; i++)
            {
                double temporalData = 0;
                if (Double.TryParse(temporalDatas[i].Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, out temporalData))
                    temporalDataList.Add(temporalData);
                else
                {
                    // One non-numeric value empties the whole list; the distribution and total
                    // already set are kept.
                    temporalDataList.Clear();
                    return;
                }

            }
        }

        /// <summary>
        /// The two custom distributions set Algorithm to "Custom" and TemporalScale to the
        /// distribution name. Any other name becomes the Algorithm with an empty TemporalScale. The
        /// comparison is case-sensitive, and empty input changes nothing.
        /// </summary>
        public static void SetAlgorithmOrTemporalScale(CostObjectInput input, string distribution)
        {
            if (string.IsNullOrEmpty(distribution))
                return;

            if (string.Compare(distribution, "Custom - Monthly") == 0 || string.Compare(distribution, "Custom - Yearly") == 0)
            {
                input.UserValue.Algorithm = "Custom";
                input.UserValue.TemporalScale = distribution;
            }
            else
            {
                input.UserValue.Algorithm = distribution;
                input.UserValue.TemporalScale = "";
            }
        }
        #endregion
        #region Excel

        /// <summary>
        /// Looks up a worksheet by name while holding the view's lock. Any exception from the
        /// lookup gives null, and the finally block releases the lock even after the return.
        /// </summary>
        public static IWorksheet GetWorksheet(WorkbookView wv, string worksheetName)
        {
            if (wv == null || string.IsNullOrEmpty(worksheetName))
                return null;
            wv.GetLock();
            try
            {
                return wv.ActiveWorkbook.Worksheets[worksheetName];
            }
            catch { return null; }
            finally
            {
                wv.ReleaseLock();
            }
        }

        /// <summary>
        /// Builds an address in column A below the used range: 10 used rows and an offset of 2 give
        /// "A12".
        /// </summary>
        public static string GetNextACellString(IWorksheet worksheet, int rowOffset)
        {
            int usedRows = worksheet.UsedRange.RowCount + rowOffset;
            return "A" + usedRows.ToString();
        }

        /// <summary>
        /// Builds a defined-name formula for the range's current region, replacing each
        /// $A$&lt;row&gt; reference in the region's address with the range's own address. For a
        /// range at $A$5 in the region $A$1:$C$10 on a sheet named Data, the result is
        /// ='Data'!$A$5:$C$10. The sheet name is quoted so names containing spaces work.
        /// </summary>
        public static string GetDefineNameString(IRange range)
        {
            Regex regEx = new Regex(@"\$A\$\d+");
            string relativeCurrentRegionAddress = regEx.Replace(range.CurrentRegion.Address, range.Address);
            return "='" + range.Worksheet.Name + "'!" + relativeCurrentRegionAddress;
        }

        /// <summary>
        /// Puts the sheet name and an underscore in front of the name, so sheet Data and name
        /// Equation give Data_Equation.
        /// </summary>
        public static string GetDefinedName(IWorksheet worksheet, string name)
        {
            return worksheet.Name + "_" + name;
        }

        /// <summary>
        /// Two string columns, Name and Value, used by every ToExcelWorksheet and
        /// FromExcelWorksheet in this file; the readers look up exactly these column names.
        /// </summary>
        public static DataTable CreateNameValueDataTable()
        {
            return new DataTable()
                    {
                        Columns =
                        {
                            {"Name", typeof (string)},
                            {"Value", typeof (string)}
                        }
                    }; 
        }

        /// <summary>
        /// Six string columns for calibration rows. Numeric-looking fields such as Tolerance and
        /// Iterations are also kept as text.
        /// </summary>
        public static DataTable CreateCalibrationsDataTable()
        {
            return new DataTable()
                    {
                        Columns =
                        {
                            {"ColumnName", typeof (string)},
                            {"CostObjectName", typeof (string)},
                            {"InputName", typeof (string)},
                            {"TargetName", typeof (string)},
                            {"Tolerance", typeof (string)},
                            {"Iterations", typeof (string)},
                        }
                    }; 
        }
        #endregion
        #region TruePlanning

        /// <summary>
        /// Looks only at the top level of the folder for a file named exactly version.txt, the same
        /// name KbFileNamesDict gives the Version tag.
        /// </summary>
        public static bool HasVersionFile(string folderPath)
        {
            List<string> fileList = Directory.GetFiles(folderPath).ToList();
            bool isEvroRixSavedPackage = false;
            foreach (string filePath in fileList)
            {
                if (Path.GetFileName(filePath) == "version.txt")
                {
                    isEvroRixSavedPackage = true;
                    break;
                }
            }
            return isEvroRixSavedPackage;
        }

        /// <summary>
        /// Equal when both lists have the same count and the same strings at every index, compared
        /// case-sensitively, so order matters.
        /// </summary>
        public static bool CompareStringLists(List<string> src, List<string> dest)
        {
            if (src.Count != dest.Count)
                return false;
            for (int i = 0; i < src.Count; i++)
            {
                if (src[i] != dest[i])
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Reads a worksheet into a table named "Cost Objects" while holding the view's lock. A
        /// missing sheet, or a data set with other than one table, gives an empty table. After
        /// trimming the column names it can turn numeric date cells into short date text, drops
        /// hidden columns, removes columns with an empty header and no data, and removes rows that
        /// lack a valid Guid Id or are entirely blank. It can also add a 1-based "row" column at
        /// the front. A RowTempId column, when present, feeds the calibration id map and is then
        /// removed.
        /// </summary>
        public static DataTable GetDataTableFromSpreadSheetGear(WorkbookView wv, string worksheetName, bool needRowColumn, bool removeHiddenColumn, bool convertDateToString)
        {
            DataTable dataTable = new DataTable();
            wv.GetLock();
            try
            {
                IWorksheet worksheet = GetWorksheet(wv, worksheetName);
                if (worksheet == null)
                    return dataTable;

                IRange range = worksheet.UsedRange;
                DataSet ds = range.GetDataSet(GetDataFlags.FormattedText);
                // few situation in multiple return tables. enclosing table, macro table etc.
                if (ds == null || ds.Tables.Count != 1)
                    return dataTable;

                // Copy detaches the table from the data set returned by GetDataSet, so columns and
                // rows can be removed from it freely.
                dataTable = ds.Tables[0].Copy();
                dataTable.TableName = "Cost Objects";

                foreach (DataColumn col in dataTable.Columns)
                    col.ColumnName = col.ColumnName.Trim();

                if (convertDateToString)
                {
                    // check the date colnumns
                    for (int i = 0; i < range.ColumnCount; i++)
                    {
                        IRange headerCell = range[0, i];
                        if (removeHiddenColumn && headerCell.Columns.Hidden)
                            continue;
                        headerCell.Text.Trim();

                        // Data rows start at range row 1 because row 0 is the header, so range row
                        // j corresponds to table row j - 1.
                        for (int j = 1; j < range.RowCount; j++)
                        {
                            IRange cell = range[j, i];
                            // Only numeric cells are candidates. The cell's Entry text, as typed,
                            // is parsed as a date and, when it parses, is written as short date
                            // text in the current culture.
                            if (cell.ValueType != SpreadsheetGear.ValueType.Number)
                                continue;

                            string cellText = cell.Entry;
                            if (cellText == "")
                                continue;

                            DateTime d = DateTime.MinValue;
                            if (DateTime.TryParse(cellText, out d))
                            {
                                dataTable.Rows[j - 1][i] = d.ToShortDateString();
                            }
                        }
                    }
                }
                for (int i = 0; i < range.ColumnCount; i++)
                {
                    if (removeHiddenColumn && range[0, i].Columns.Hidden)
                        dataTable.Columns.Remove(range[0, i].Value.ToString());
                }

                #region clean up empty rows and columns
                int intialRowCount = dataTable.Rows.Count;
                // Columns are scanned from last to first so that RemoveAt does not shift the
                // indices still to be visited.
                for (int i = dataTable.Columns.Count - 1; i >= 0; --i)
                {
                    // quick checkpoint on column
                    if (dataTable.Columns[i].ColumnName == "Id")
                        continue;

                    // remove empty columns
                    if (range[0, i].Value == null || range[0, i].Value.ToString().Length == 0)
                    {
                        // If the heading value is empty, check if the column is also empty.
                        bool isEmptyColumn = true;
                        for (int j = 0; j < intialRowCount; ++j)
                        {
                            if (dataTable.Rows[j][i] != DBNull.Value
                                && dataTable.Rows[j][i].ToString().Trim().Length != 0)
                            {
                                isEmptyColumn = false;
                                break;
                            }
                        }

                        if (isEmptyColumn)
                            dataTable.Columns.RemoveAt(i);
                    }
                }

                // remove rows with no valid Id or all blanks
                List<int> rowsToDelete = new List<int>();
                // Rows are collected from the bottom up, so deleting them in that order keeps the
                // earlier indices pointing at the right rows when a deleted row is removed at
                // once.
                for (int i = dataTable.Rows.Count - 1; i >= 0; --i)
                {
                    // When an Id column exists, a row whose Id is empty or is not a Guid is
                    // removed, whatever its other cells hold.
                    if (dataTable.Columns.Contains("Id")
                        && (dataTable.Rows[i]["Id"] == DBNull.Value
                            || !Guid.TryParse(dataTable.Rows[i]["Id"].ToString(), out _)))
                    {
                        rowsToDelete.Add(i);
                        continue;
                    }

                    bool emptyCheck = true;
                    for (int j = 0; j < dataTable.Columns.Count; ++j)
                    {
                        if (dataTable.Rows[i][j] != DBNull.Value
                            && dataTable.Rows[i][j].ToString().Trim().Length != 0)
                        {
                            emptyCheck = false;
                            break;
                        }
                    }

                    if (emptyCheck)
                        rowsToDelete.Add(i);
                }

                // delete the accumulated rows
                foreach (int row in rowsToDelete)
                    dataTable.Rows[row].Delete();

                #endregion clean up empty rows and columns

                // add a temp col for row number if necessary
                if (dataTable.Columns.Contains("row"))
                    throw new Exception("Worksheet contains 'row' column!");
                // Adds a text column at position 0 that numbers the rows 1, 2, 3 in table order.
                // An existing "row" column is rejected just above, so the two cannot clash.
                if (needRowColumn)
                {
                    dataTable.Columns.Add("row", typeof(string));
                    dataTable.Columns["row"].SetOrdinal(0);
                    int num = 1;
                    foreach (DataRow dr in dataTable.Rows)
                    {
                        dr["row"] = num.ToString();
                        ++num;
                    }
                }

                // perform an updating of RowTempId to Id on the incremental map if the fields were imported
                if (dataTable.Columns.Contains("RowTempId"))
                {
                    // Each Id is mapped to its RowTempId before the helper column is removed.
                    foreach (DataRow dr in dataTable.Rows)
                        ApplicationSpace.Workspace.Calibrations.AddIdMapEntry(dr["Id"].ToString(), dr["RowTempId"].ToString());
                    dataTable.Columns.Remove("RowTempId");
                }
            }
            finally
            {
                wv.ReleaseLock();
            }

            return dataTable;
        }

        /// <summary>
        /// Builds a typed copy of a raw table. Each header is parsed. A recognized value-type short
        /// name gives a column of the mapped .NET type under the full header. A header without a
        /// short name gives an Id column of type Guid, or otherwise a string column under the
        /// parsed name. Cells are then copied by position, and empty cells stay null.
        /// </summary>
        public static DataTable GetAdjustedDataTable(DataTable dt)
        {
            if (dt == null)
                return null;

            DataTable adjustDT = new DataTable();
            foreach (DataColumn col in dt.Columns)
            {
                //adjust the column name
                if (col.ColumnName == "DataSourceId")
                {
                    if (dt.Columns.Contains("Id"))
                        throw new Exception("Contain both \"Id\" and \"DataSourceId\"!");
                    // The rename also changes the column in the input table, since col belongs to
                    // dt.
                    col.ColumnName = "Id";
                }

                ColumnInfo colInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(col.ColumnName);
                Type dataType = null;
                if (colInfo.UnitConversion.ValueTypeShortName != "")
                {
                    // There is a property def, try to check it out
                    if (ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict.ContainsKey(colInfo.UnitConversion.ValueTypeShortName))
                    {
                        int valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict[colInfo.UnitConversion.ValueTypeShortName];
                        dataType = ApplicationSpace.Workspace.DataTypes.ValueTypeToDataTypeDict[valueType];
                        adjustDT.Columns.Add(col.ColumnName, dataType);
                    }
                }
                else
                {
                    if (colInfo.Name == "Id")
                        adjustDT.Columns.Add(colInfo.Name, typeof(System.Guid));
                    else
                        adjustDT.Columns.Add(colInfo.Name, typeof(string));
                }
            }

            foreach (DataRow readRow in dt.Rows)
            {
                DataRow newRow = adjustDT.NewRow();
                int columnIndex = 0;
                foreach (var item in readRow.ItemArray)
                {
                    DataColumn dc = adjustDT.Columns[columnIndex];
                    // do not import empty cells
                    if (item == null || item.ToString().Length == 0)
                    {
                        ++columnIndex;
                        continue;
                    }

                    if(dc.DataType == typeof(string))
                        newRow[columnIndex] = item.ToString();
                    else if (dc.DataType == typeof(System.Guid))
                    {
                        // Each Guid is recorded in the calibration id map against its original
                        // text.
                        Guid id = new Guid(item.ToString());
                        newRow[columnIndex] = id;
                        ApplicationSpace.Workspace.Calibrations.AddIdMapEntry(id.ToString(), item.ToString());
                    }
                    else if (dc.DataType == typeof(System.Double))
                    {
                        double val = Convert.ToDouble(item);
                        newRow[columnIndex] = val;
                    }
                    else if (dc.DataType == typeof(System.Int64))
                    {
                        long val = Convert.ToInt64(item);
                        newRow[columnIndex] = val;
                    }
                    else if (dc.DataType == typeof(System.Int32))
                    {
                        int val = Convert.ToInt32(item);
                        newRow[columnIndex] = val;
                    }
                    else if (dc.DataType == typeof(System.DateTime))
                    {
                        string valString = item.ToString();
                        DateTime val = DateTime.MinValue;
                        // Dates are first parsed as invariant text. If that fails, a string of
                        // plain digits such as 45000 is read as an OLE Automation date serial
                        // through DateTime.FromOADate. A value that still gives DateTime.MinValue
                        // leaves the cell null.
                        if (!DateTime.TryParse(valString, CultureInfo.InvariantCulture, DateTimeStyles.None, out val))
                        {
                            double valueNum;
                            if (double.TryParse(valString, NumberStyles.None, CultureInfo.InvariantCulture, out valueNum))
                                val = DateTime.FromOADate(valueNum);
                        }

                        if (val != DateTime.MinValue)
                            newRow[columnIndex] = val;
                    }
                    else
                        throw new Exception("Invalid data type to import");
                    ++columnIndex;
                }
                adjustDT.Rows.Add(newRow);
            }

            return adjustDT;
        }

        /// <summary>
        /// Returns the index of the grid column whose Name matches exactly, or -1.
        /// </summary>
        public static int GetDataGridViewColumnIndex(DataGridView dgv, string columnName)
        {
            if (dgv == null || string.IsNullOrWhiteSpace(columnName))
                return -1;

            foreach (DataGridViewColumn col in dgv.Columns)
            {
                if (col.Name == columnName)
                    return col.Index;
            }
            return -1;
        }
        #endregion
        #region Curve Finder / Dependency Finder

        /// <summary>
        /// Returns the ratio sd / mean, so 2 / 10 gives 0.2. A zero mean gives NaN instead of
        /// infinity, and a negative mean gives a negative ratio.
        /// </summary>
        public static double GetCoefficientOfVariation(double sd, double mean)
        {
            if (mean == 0)
                return double.NaN;
            else
                return sd / mean;
        }

        /// <summary>
        /// Sets the workspace tree-view filter's condition for parentItem. When the key already
        /// exists a copy is stored; otherwise the given instance itself is added. It then reassigns
        /// the property and runs the search.
        /// </summary>
        public static void UpdateFilterConditionAndSearch(GlobalDefinitions.ParentItem parentItem, GlobalDefinitions.ChildItem childItem)
        {
            if (ApplicationSpace.Workspace.TreeViewFilterConditions.Conditions.ContainsKey(parentItem))
                ApplicationSpace.Workspace.TreeViewFilterConditions.Conditions[parentItem] = childItem.Copy();
            else
                ApplicationSpace.Workspace.TreeViewFilterConditions.Conditions.Add(parentItem, childItem);
            ApplicationSpace.Workspace.TreeViewFilterConditions = ApplicationSpace.Workspace.TreeViewFilterConditions;   //chang it to trigger the event chain

            ApplicationSpace.SearchUserControl.DoSearch();
        }
        #endregion

        /// <summary>
        /// Reads the TemporalDataValue children of a TemporalDataValues child, parsing each with
        /// the invariant culture. A missing container gives an empty list, and a non-numeric value
        /// throws.
        /// </summary>
        public static List<double> GetTemporalDataValues(XmlNode node)
        {
            var values = new List<double>();
            var temporalDataValuesNode = node.SelectSingleNode("TemporalDataValues");
            if (temporalDataValuesNode != null)
            {
                var temporalDataNodes = temporalDataValuesNode.SelectNodes("TemporalDataValue");
                foreach (XmlNode temporalDataNode in temporalDataNodes)
                {
                    var value = Convert.ToDouble(temporalDataNode.InnerText, CultureInfo.InvariantCulture);
                    values.Add(value);
                }
            }
            return values;
        }

        /// <summary>
        /// Writes nothing for an empty list, which GetTemporalDataValues reads back as an empty
        /// list. The doubles are written through WriteValue in XML number format.
        /// </summary>
        public static void WriteTemporalDataValues(XmlWriter writer, List<double> values)
        {
            if(values.Count == 0)
                return;

            writer.WriteStartElement("TemporalDataValues");
            foreach (double value in values)
            {
                WriteXMLElementValue(writer, "TemporalDataValue", value);
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// Removes every CR and LF character, joining lines with no separator, so "a\r\nb" becomes
        /// "ab". Null stays null.
        /// </summary>
        public static string RemoveCarriageReturn(string source)
        {
            if (source == null)
                return null;

            return source.Replace("\r\n", "").Replace("\r", "").Replace("\n", "");
        }

        /// <summary>
        /// Assumes the last character is a ')' and walks left, keeping a nesting count, until it
        /// reaches the '(' that brings the count to zero; it returns that index. For "f(a(b))" it
        /// skips the inner pair and returns 1. It returns -1 for empty text or when the count never
        /// reaches zero.
        /// </summary>
        public static int FindMatchingOpenParenPos(string source)
        {
            if (string.IsNullOrEmpty(source))
                return -1;

            int currentPos = source.Length - 1;
            int nestedLevel = 1;
            while (nestedLevel > 0 && currentPos > 0)
            {
                char currentChar = source[--currentPos];
                if (currentChar == '(')
                    nestedLevel--;
                else if (currentChar == ')')
                    nestedLevel++;
            }
            if (nestedLevel > 0)
                return -1;

            return currentPos;
        }

        /// <summary>
        /// Clears the first title, both axis titles and all series, and sets each axis minimum and
        /// maximum to NaN, which makes the chart compute them automatically. It returns without
        /// changes when the chart is null or the area index is out of range.
        /// </summary>
        public static void ClearChart(Chart chart, int chartAreaIndex)
        {
            if (chart == null || chartAreaIndex < 0)
                return;

            if (chart.ChartAreas.Count <= chartAreaIndex)
                return;

            if(chart.Titles.Count > 0)
                chart.Titles[0].Text = "";
            var chartArea = chart.ChartAreas[chartAreaIndex];
            chartArea.AxisX.Title = "";
            chartArea.AxisX.Minimum = double.NaN;
            chartArea.AxisX.Maximum = double.NaN;

            chartArea.AxisY.Title = "";
            chartArea.AxisY.Minimum = double.NaN;
            chartArea.AxisY.Maximum = double.NaN;

            if (chart.Series != null)
                chart.Series.Clear();
        }

        /// <summary>
        /// Applies the "N" format with the given number of decimals to the chosen axes of every
        /// chart area; for example, N2 shows 1234.5 as 1,234.50 in an English culture.
        /// </summary>
        public static void SetChartAxisDecimal(Chart chart, uint numberofDecimals, ChartAxisEnum chartAxisEnum)
        {
            string format = string.Format("N{0}", numberofDecimals);
            foreach (ChartArea area in chart.ChartAreas)
            {
                if (chartAxisEnum == ChartAxisEnum.Both)
                {
                    area.AxisX.LabelStyle.Format = format;
                    area.AxisY.LabelStyle.Format = format;
                }
                else if (chartAxisEnum == ChartAxisEnum.XAxis)
                    area.AxisX.LabelStyle.Format = format;
                else if (chartAxisEnum == ChartAxisEnum.YAxis)
                    area.AxisY.LabelStyle.Format = format;
            }
        }

        /// <summary>
        /// Reads the AppDataPath value from a per-version key in the current user's registry, whose
        /// name is built from ApplicationInfo's major and minor versions. It falls back to the
        /// roaming application data folder when the value is empty.
        /// </summary>
        public static string GetAppDataPath()
        {
            string keyString = @"Software\TorsaNo\TruePlanning_" + ApplicationSpace.ApplicationInfo.MajorVersion + "_" + ApplicationSpace.ApplicationInfo.MinorVersion;
            object ss = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyString).GetValue("AppDataPath", "");
            string folderPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            if (ss != null && ss.ToString() != "")
                folderPath = ss.ToString();

            return folderPath;
        }

        /// <summary>
        /// Does the same lookup for the DataSetsDirectory value, with the same fallback.
        /// </summary>
        public static string GetUserDataSetsPath()
        {
            string keyString = @"Software\TorsaNo\TruePlanning_" + ApplicationSpace.ApplicationInfo.MajorVersion + "_" + ApplicationSpace.ApplicationInfo.MinorVersion;
            object ss = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyString).GetValue("DataSetsDirectory", "");
            string folderPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            if (ss != null && ss.ToString() != "")
                folderPath = ss.ToString();
            return folderPath;
        }

        /// <summary>
        /// Joins the app data path with the application's name; the DataSetCache and DataSets
        /// helpers build their paths on this.
        /// </summary>
        public static string GetApplicationInAppDataPath()
        {
            return Path.Combine(GetAppDataPath(), ApplicationSpace.ApplicationInfo.GetTruePlanningName());
        }

        public static string GetEvroRixDataSetCachePath()
        {
            return Path.Combine(GetApplicationInAppDataPath(), "DataSetCache");
        }

        public static string GetEvroRixDataSetsPath()
        {
            return Path.Combine(GetApplicationInAppDataPath(), "DataSets");
        }

        /// <summary>
        /// Reads InstallDir from the same key. Unlike the other two lookups, no fallback folder is
        /// used, so an unset value gives empty text.
        /// </summary>
        public static string GetTruePlanningInstallDirPath()
        {
            string keyString = @"Software\TorsaNo\TruePlanning_" + ApplicationSpace.ApplicationInfo.MajorVersion + "_" + ApplicationSpace.ApplicationInfo.MinorVersion;
            object ss = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyString).GetValue("InstallDir", "");
            string folderPath = string.Empty;
            if (ss != null && ss.ToString() != "")
                folderPath = ss.ToString();
            return folderPath;
        }
    }
}
