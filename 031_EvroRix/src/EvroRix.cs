/*
 * Filters a source DataTable by search strings and per-column conditions, summarises the matching
 * rows for a property panel, and hosts user controls in Krypton navigator pages whose titles
 * follow the control. GetFilterQueryResultAsDataSet calls GenerateDataGridDataTable, which builds
 * a DataTable.Select expression in GetDataGridQuery and copies the matching rows. It then passes
 * that table to GeneratePropertyDataTable and, when a category is selected, narrows the summary
 * with GenerateSelectedTextPropertyDataTable. The query code and the page visibility handler both
 * read shared state from ApplicationSpace.Workspace, and the grid step also reads
 * ApplicationSpace.ApplicationOptions.
 */
using Krypton.Navigator;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;


namespace EvroRix
{
    /// <summary>
    /// A user control that carries a page title and reports each change of it to whoever hosts it,
    /// such as EvroRixBasePage.
    /// </summary>
    public class EvroRixBaseControl : System.Windows.Forms.UserControl
    {
        public event PageTitleChangedEventHandler OnPageTitleChangedEvent;
        public string PageTitle { 
          get { 
            return m_pageTitle; 
          } 
          // The event is raised on every assignment, including when the same title is assigned
          // again.
          set { 
            m_pageTitle = value; 
            PageTitleChanged(); 
          } 
        }
        /// <summary>
        /// The null check means an assignment with no subscriber only stores the value and does not
        /// throw.
        /// </summary>
        private void PageTitleChanged() {
          if(OnPageTitleChangedEvent != null) {
            OnPageTitleChangedEvent(this, m_pageTitle);
          }
        }
        /// <summary>
        /// Starts empty rather than null, so the getter returns "" until a title is set.
        /// </summary>
        private string m_pageTitle =  "";
        public delegate void PageTitleChangedEventHandler(object sender, string pageTitle);
    }

    /// <summary>
    /// Wraps a control in an inner KryptonPage, exposed through Page, which holds the control and
    /// all the handlers set up here.
    /// </summary>
    public class EvroRixBasePage : KryptonPage
    {
      private KryptonPage m_page;
      /// <summary>
      /// The given name becomes the page text, title, description and UniqueName; the visibility
      /// handler later matches the ribbon options by that UniqueName.
      /// </summary>
      public EvroRixBasePage(string name, EvroRixBaseControl control) 
      {
        m_page = new KryptonPage();
        m_page.Text = name;
        m_page.TextTitle = name;
        m_page.TextDescription = name;
        m_page.UniqueName = name; 

        control.Dock = System.Windows.Forms.DockStyle.Fill;
        // Subscribing here lets later PageTitle assignments on the control relabel the page after
        // construction.
        control.OnPageTitleChangedEvent += new EvroRixBaseControl.PageTitleChangedEventHandler(control_OnPageTitleChangedEvent);
        m_page.Controls.Add(control);

        // Add your event handler for the VisibleChanged event
        m_page.VisibleChanged += new EventHandler(m_page_VisibleChanged);
        m_page.Validated += new EventHandler(m_page_Validated);
      }
      public KryptonPage Page { 
        get { 
          return m_page; 
        }
      }
      /// <summary>
      /// Only Text and TextTitle follow the new title; UniqueName keeps the constructor name, so
      /// matching against the ribbon options still works after a rename.
      /// </summary>
      private void control_OnPageTitleChangedEvent(object sender, string pageTitle)
      {
        m_page.Text = pageTitle;
        m_page.TextTitle = pageTitle;
      }
      /// <summary>
      /// Keeps the ribbon view-tab options in step with this page's visibility, and does nothing
      /// while no workspace exists.
      /// </summary>
      private void m_page_VisibleChanged(object sender, EventArgs e)
      {
        if (ApplicationSpace.Workspace == null)
        {
          return;
        }

        // Skips the update when the options already name this page and their checked state equals
        // the page's LastVisibleSet.
        if (ApplicationSpace.Workspace.RibbonBarViewTabOptions.PageName == m_page.UniqueName && ApplicationSpace.Workspace.RibbonBarViewTabOptions.IsChecked == m_page.LastVisibleSet)
        {
          return;
        }
        ApplicationSpace.Workspace.RibbonBarViewTabOptions.UpdateVisibility(m_page.UniqueName, m_page.LastVisibleSet);

        ApplicationSpace.Workspace.RibbonBarViewTabOptions = ApplicationSpace.Workspace.RibbonBarViewTabOptions;
      }
      private void m_page_Validated(object sender, EventArgs e)
      {
      }
    }



    /// <summary>
    /// Runs one filter over one source table; the result tables are built with Clone, ImportRow and
    /// ToTable, so the source table's rows are not changed.
    /// </summary>
    internal class LinqQuery
    {
      private GlobalDefinitions.FilterConditions m_filterConditions = null;
      private System.Data.DataTable m_sourceDataTable = null;


      /// <summary>
      /// Nothing is checked here; a null source makes GenerateDataGridDataTable return null, while
      /// null conditions make GetDataGridQuery throw.
      /// </summary>
      public LinqQuery(GlobalDefinitions.FilterConditions filterCondition, System.Data.DataTable sourceDataTable)
      {
        m_filterConditions = filterCondition;
        m_sourceDataTable = sourceDataTable;
      }

      /// <summary>
      /// With a selected category the set holds one table of that category's summary rows;
      /// otherwise it holds PropertyDataTable followed by DataGrid, in that order.
      /// </summary>
      public DataSet GetFilterQueryResultAsDataSet()
      {
        DataSet resultSet = new DataSet();
        try
        {
          DataTable dataGridTable = GenerateDataGridDataTable();
          if (dataGridTable != null)
          {
            DataTable propertyDataTable = GeneratePropertyDataTable(dataGridTable, m_filterConditions);
            if (m_filterConditions.SelectedCategory != string.Empty)
            {
              DataTable textResultTable = GenerateSelectedTextPropertyDataTable(propertyDataTable);
              resultSet.Tables.Add(textResultTable);
            }
            else
            {
              resultSet.Tables.Add(propertyDataTable);
              resultSet.Tables.Add(dataGridTable);
            }
          }
          else
          {
            // No source table, or no matching rows, gives null rather than an empty DataSet.
            resultSet = null;
          }
        }
        catch
        {
          // Any exception from the steps above also gives null; this includes CopyToDataTable
          // throwing when the selected category has no summary rows.
          resultSet = null;
        }

        return resultSet;
      }

      /// <summary>
      /// Builds the Select filter text; if there are neither search strings nor usable conditions
      /// it returns "", and Select("") returns every row.
      /// </summary>
      private string GetDataGridQuery()
      {
        string queryString = "";

        // Every search string is tried on every string column. For strings "ab" and "c" and string
        // columns A and B this yields "([A] LIKE '%ab%' OR [A] LIKE '%c%' OR [B] LIKE '%ab%' OR
        // [B] LIKE '%c%')".
        if (m_filterConditions.SearchStringList.Count > 0)
        {
          // Concatenate the conditions using string.Join with "OR" between each condition
          List<string> combinedConditionParentList = new List<string>();
          foreach (DataColumn col in m_sourceDataTable.Columns)
          {
            // Ignore all none string values: 1) any DateTime; 2) Number (Double) columns
            if (col.DataType == typeof(string))
            {
              List<string> combinedConditionList = new List<string>();
              foreach (string searchString in m_filterConditions.SearchStringList)
              {
                // A single quote in the search text is doubled so it stays inside the quoted
                // expression literal, and a null search string counts as "".
                string subConditionString = "[" + GlobalDefinitions.EscapeSpecialCharacters(col.ColumnName) + "] LIKE '%" + (searchString ?? "").Replace("'", "''") + "%'";
                combinedConditionList.Add(subConditionString);
              }
              if (combinedConditionList.Count > 0)
              {
                string combinedConditionListString = string.Join(" OR ", combinedConditionList.ToArray()); // Join with "OR"
                combinedConditionParentList.Add(combinedConditionListString);
              }
            }
          }
          if (combinedConditionParentList.Count > 0)
          {
            string combinedConditionString = string.Join(" OR ", combinedConditionParentList.ToArray()); // Join with "OR"
            queryString = queryString + combinedConditionString;
            queryString = "(" + queryString + ")";
          }
        }

        List<string> filterConditionList = new List<string>();
        foreach (KeyValuePair<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> item in m_filterConditions.Conditions)
        {
          string name = item.Key.Name;
          int valueType = item.Key.ValueType;

          // It is for excluding filter in the text control
          if (m_filterConditions.SelectedCategory == name)
          {
            continue;
          }

          string escapeChar = GlobalDefinitions.EscapeSpecialCharacters(name);
          // The indexer throws for a value type missing from the dictionary, and intrinsic types
          // without a case below add no condition.
          switch (ApplicationSpace.Workspace.DataTypes.ValueTypeToIntrinsicTypeDict[valueType])
          {
            case GlobalDefinitions.IntrinsicTypeEnum.String:
              {
                List<string> curFilterCondition = new List<string>();
                foreach (string condition in item.Value.NameList)
                {
                  string curItemStr = "";
                  // The EmptyValue marker becomes IS NULL, which matches GeneratePropertyDataTable
                  // writing EmptyValue for groups of null values.
                  if (condition == GlobalDefinitions.EmptyValue)
                  {
                    curItemStr = "[" + escapeChar + "] IS NULL";
                  }
                  else
                  {
                    // For the names "Red" and "O'Neil" on column Color this case produces
                    // "([Color] = 'Red' OR [Color] = 'O''Neil')".
                    curItemStr = "[" + escapeChar + "] = '" + (condition ?? "").Replace("'", "''") + "'";
                  }
                  curFilterCondition.Add(curItemStr);
                }

                // Concatenate the conditions using string.Join with "OR" between each condition
                string conditionString = "";
                if (curFilterCondition.Count > 0)
                {
                  conditionString = string.Join(" OR ", curFilterCondition.ToArray()); // Join with "OR"
                }

                if (conditionString.Length > 0)
                {
                  conditionString = "(" + conditionString + ")";
                  filterConditionList.Add(conditionString);
                }
                break;
              }

            case GlobalDefinitions.IntrinsicTypeEnum.Date:
              {
                // Both bounds are inclusive and written in invariant culture between # delimiters;
                // an empty converted string means that bound is absent.
                string start = GlobalDefinitions.ConvertNullableDateTimeToString(item.Value.StartDate, CultureInfo.InvariantCulture);
                string end = GlobalDefinitions.ConvertNullableDateTimeToString(item.Value.EndDate, CultureInfo.InvariantCulture);

                string conditionString = "";
                if ((start.Length > 0) && (end.Length > 0))
                {
                  conditionString = conditionString + " ([" + escapeChar + "] >= #" + start;
                  conditionString = conditionString + "# AND [" + escapeChar + "] <= #" + end + "#)";
                }
                else if ((start.Length > 0) && (end.Length == 0))
                {
                  conditionString = conditionString + " [" + escapeChar + "] >= #" + start + "#";
                }
                else if ((start.Length == 0) && (end.Length > 0))
                {
                  // An end date alone gives " [D] <= #end#", and with neither bound nothing is
                  // added for this column.
                  conditionString = conditionString + " [" + escapeChar + "] <= #" + end + "#";
                }

                if (conditionString.Length > 0)
                {
                  filterConditionList.Add(conditionString);
                }
                break;
              }
            case GlobalDefinitions.IntrinsicTypeEnum.Double:
            case GlobalDefinitions.IntrinsicTypeEnum.Long:
              {
                // Min and Max use the "R" format and are wrapped in quotes, so a Min of 1.5 with
                // no Max on column P yields " [P] >= '1.5'".
                string min = GlobalDefinitions.ConvertNullableDoubleToString(item.Value.Min, "R", CultureInfo.InvariantCulture);
                if (min != "")
                {
                  min = "'" + min + "'";
                }
                string max = GlobalDefinitions.ConvertNullableDoubleToString(item.Value.Max, "R", CultureInfo.InvariantCulture);
                if (max != "")
                {
                  max = "'" + max + "'";
                }
                string conditionString = "";
                if ((min.Length > 0) && (max.Length > 0))
                {
                  conditionString = conditionString + " ([" + escapeChar + "] >= " + min;
                  conditionString = conditionString + " AND [" + escapeChar + "] <= " + max + ")";
                }
                else if ((min.Length > 0) && (max.Length == 0))
                {
                  conditionString = conditionString + " [" + escapeChar + "] >= " + min;
                }
                else if ((min.Length == 0) && (max.Length > 0))
                {
                  conditionString = conditionString + " [" + escapeChar + "] <= " + max;
                }
                if (conditionString.Length > 0)
                {
                  filterConditionList.Add(conditionString);
                }
                break;
              }
          }
        }

        // in case of one or more search strings set, we need to add "AND" keyword
        if ((queryString.Length > 0) && (filterConditionList.Count > 0))
        {
          queryString += " AND ";
        }

        if (filterConditionList.Count > 0)
        {
          // The final form is the search group, then " AND ", then each condition joined by " AND
          // ", for example "(...LIKE...) AND ([Color] = 'Red') AND  [D] >= #...#".
          queryString = queryString + string.Join(" AND ", filterConditionList.ToArray()); // Join with "AND"
        }
        return queryString;
      }

      /// <summary>
      /// Returns null when the source is null or when no row matches; otherwise it returns a copy
      /// of the matching rows named DataGrid.
      /// </summary>
      public DataTable GenerateDataGridDataTable()
      {
        DataTable dataGridTable = null;
        if (m_sourceDataTable == null)
        {
          return dataGridTable;
        }
        string queryString = GetDataGridQuery();
        queryString = queryString.Replace("\r\n", "\n");

        DataRow[] filteredRows = m_sourceDataTable.Select(queryString);

        // The row indices found in the source are sorted so the rows are copied in source table
        // order, whatever order Select returned them in.
        if (filteredRows.Count() > 0)
        {
          // Create a list to store the original positions
          List<int> originalPositions = new List<int>();
          foreach (DataRow row in filteredRows)
          {
            int newIndex = m_sourceDataTable.Rows.IndexOf(row);
            originalPositions.Add(newIndex);
          }
          int[] originalPositionArray = originalPositions.ToArray();
          Array.Sort(originalPositionArray);

          // Clone copies only the schema, so the Id column's type can be switched to Guid here,
          // before any rows are imported.
          dataGridTable = m_sourceDataTable.Clone();
          dataGridTable.TableName = "DataGrid";
          if (dataGridTable.Columns.Contains("Id"))
          {
            if (dataGridTable.Columns["Id"].DataType != typeof(Guid))
            {
              dataGridTable.Columns["Id"].DataType = typeof(Guid);
            }
          }

          // Add the sorted rows
          foreach (int originalPosition in originalPositionArray)
          {
            dataGridTable.ImportRow(m_sourceDataTable.Rows[originalPosition]);
          }

          // A column is kept when at least one row holds a value that is neither null nor an empty
          // string; ToTable keeps the kept columns in their original order.
          if (ApplicationSpace.ApplicationOptions.HideEmptyColumns)
          {
            List<string> nonNullColumns = new List<string>(); // List to store columns with at least one non-empty value

            // Iterate through each column to check for non-empty values
            foreach (DataColumn col in dataGridTable.Columns)
            {
              bool hasNonEmptyValue = (from r in dataGridTable.Rows.OfType<DataRow>() where !r.IsNull(col) && r[col] != System.DBNull.Value && r[col].ToString() != string.Empty select r).Any();
              if (hasNonEmptyValue == true)
              {
                nonNullColumns.Add(col.ColumnName);
              }
            }

            // Dropped columns are absent from the table GeneratePropertyDataTable receives, so
            // they get no summary rows.
            dataGridTable = dataGridTable.DefaultView.ToTable(false, nonNullColumns.ToArray());
          }
        }

        return dataGridTable;
      }

      /// <summary>
      /// Builds summary rows with the columns from AddColumns. Each string column gives one row per
      /// distinct value with its row count, and each DateTime or double column gives one row
      /// holding its non-null count. Rows are ordered Priority, Characteristics, Date, then Number.
      /// It returns null when the grid is null or empty or the conditions are null.
      /// </summary>
      public static DataTable GeneratePropertyDataTable(DataTable dataGridTable, GlobalDefinitions.FilterConditions filterConditions)
      {
        if ((dataGridTable == null) || (dataGridTable.Rows.Count == 0) || (filterConditions == null))
        {
          return null;
        }

        DataTable dataTable = new DataTable();
        dataTable.TableName = "PropertyDataTable";

        // These staging tables keep the group order fixed whatever order the columns arrive in.
        DataTable priorityDataTable = new DataTable();
        DataTable characterisDataTable = new DataTable();
        DataTable dateDataTable = new DataTable();
        DataTable numberDataTable = new DataTable();

        AddColumns(dataTable);
        AddColumns(priorityDataTable);
        AddColumns(characterisDataTable);
        AddColumns(dateDataTable);
        AddColumns(numberDataTable);

        string name = null;
        string val = null;
        int valType = 0;
        int count = 0;
        int order = 0;
        string groupName = null;

        List<string> filterList = new List<string>();

        // Fill up the filter list
        foreach (KeyValuePair<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> item in filterConditions.Conditions)
        {
          string key = item.Key.Name;
          filterList.Add(key);
        }

        // The first run is to populate the data grid
        foreach (DataColumn dataColumn in dataGridTable.Columns)
        {
          name = dataColumn.ColumnName;

          // Exclude system fields
          if ((name == "Id") || (name == "Name") || (name == "Level"))
          {
            continue;
          }

          // Only filterable column is the selection, because of performance reason
          if ((filterList.Contains(name) == true) && (name != filterConditions.SelectedCategory))
          {
            continue;
          }

          // For the values Red, Red, null in column Color this gives (Color, Characteristics, 1,
          // "Red", Text type, "", 2) and (Color, Characteristics, 1, EmptyValue, Text type, "",
          // 1).
          if (dataColumn.DataType == typeof(string))
          {
            // Group the data row on the specific field and count how many
            var groupedData =
            from row in dataGridTable.AsEnumerable()
            group row by new { Value = row.Field<string>(name) } into grp
            select new
            {
              grp.Key,
              Count = grp.Count()
            };

            // Create two empty data tables for the priority and non priority tables
            DataTable tmpPriorityDataTable = priorityDataTable.Clone();
            DataTable tmpCharacteristicsDataTable = characterisDataTable.Clone();

            foreach (var item in groupedData)
            {
              if (item.Key.Value == null)
              {
                val = GlobalDefinitions.EmptyValue;
              }
              else
              {
                val = item.Key.Value.ToString();
              }
              valType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Text"];
              count = item.Count;
              order = 1;
              groupName = "Characteristics";

              // 
              // We won't put all those zero counted data items into the result data table
              //
              if (count == 0) 
              {
                continue;
              }
              else if (filterConditions.PriorityList.Contains(name))
              {
                order = 0;
                groupName = "Priority";
                tmpPriorityDataTable.Rows.Add(new object[] { name, groupName, order, val, valType, "", count });
              }
              else
              {
                tmpCharacteristicsDataTable.Rows.Add(new object[] { name, groupName, order, val, valType, "", count });
              }
            }

            // Each column's rows are sorted by Value before being appended, so rows stay grouped
            // by column in column order with the values ascending within each column.
            if (tmpPriorityDataTable.Rows.Count > 0)
            {
              tmpPriorityDataTable = GlobalDefinitions.SortDataTable(tmpPriorityDataTable, "Value", "ASC");
              foreach (DataRow dataRow in tmpPriorityDataTable.Rows)
              {
                priorityDataTable.ImportRow(dataRow);
              }
            }

            if (tmpCharacteristicsDataTable.Rows.Count > 0)
            {
              tmpCharacteristicsDataTable = GlobalDefinitions.SortDataTable(tmpCharacteristicsDataTable, "Value", "ASC");
              foreach (DataRow dataRow in tmpCharacteristicsDataTable.Rows)
              {
                characterisDataTable.ImportRow(dataRow);
              }
            }
          }
          else
          {
            val = null;
            // Non-string columns are counted by non-null rows and given a null Value; a column
            // with no values is skipped.
            string queryString = "[" + GlobalDefinitions.EscapeSpecialCharacters(name) + "] IS NOT NULL";
            count = dataGridTable.Select(queryString).Length;
            if (count == 0)
            {
              continue;
            }

            order = 1;

            // Only DateTime and double columns give a row here, so columns of other non-string
            // types add nothing.
            if (dataColumn.DataType == typeof(DateTime))
            {
              valType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Date"];
              groupName = "Date";
              dateDataTable.Rows.Add(new object[] { name, groupName, order, val, valType, "", count });
            }
            else if (dataColumn.DataType == typeof(double))
            {
              valType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Number"];
              // Number columns are labelled with the group name "Performance" but collected in
              // their own table, which is appended last.
              groupName = "Performance";
              numberDataTable.Rows.Add(new object[] { name, groupName, order, val, valType, "", count });
            }
          }
        }

        AddRows(priorityDataTable, dataTable);
        AddRows(characterisDataTable, dataTable);
        AddRows(dateDataTable, dataTable);
        AddRows(numberDataTable, dataTable);

        return dataTable;
      }

      /// <summary>
      /// Keeps only the summary rows whose Name is the selected category; the quote doubling stops
      /// the name from ending the string literal early.
      /// </summary>
      private DataTable GenerateSelectedTextPropertyDataTable(DataTable propertyDataTable)
      {
        if (propertyDataTable == null)
        {
          return null;
        }

        string selectedName = m_filterConditions.SelectedCategory.Replace("'", "''");
        string filterString = "Name = '" + selectedName + "'";
        // CopyToDataTable throws when no row matches, and GetFilterQueryResultAsDataSet turns that
        // exception into a null result.
        return propertyDataTable.Select(filterString).CopyToDataTable();
      }

      /// <summary>
      /// Rows.Add calls in this class pass their values in this column order: name, group, group
      /// number, value, value type, unit, count; the unit is always "".
      /// </summary>
      static private void AddColumns(DataTable dt)
      {
        dt.Columns.Add("Name", typeof(string));
        dt.Columns.Add("GroupName", typeof(string));
        dt.Columns.Add("GroupNumber", typeof(int));
        dt.Columns.Add("Value", typeof(string));
        dt.Columns.Add("ValueType", typeof(int));
        dt.Columns.Add("DataUnit", typeof(string));
        dt.Columns.Add("ItemCount", typeof(int));
      }

      /// <summary>
      /// Copies every row of src into des and does nothing if either table is null.
      /// </summary>
      static private void AddRows(DataTable src, DataTable des)
      {
        if ((src == null) || (des == null))
        {
          return;
        }

        foreach (DataRow dataRow in src.Rows)
        {
          des.ImportRow(dataRow);
        }
      }

    } // end of class LinqQuery

} // end of namespace
