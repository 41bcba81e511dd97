/*
 * Reads the whole DataItemSelections table once, at construction, and keeps only the rows whose
 * CatalogId resolves through the passed Catalogs. Each kept selection is indexed by its
 * DISelectionId and by the pair of DataItemDefinitionId and ShortName. When it has a list id, it
 * is also indexed by the pair of SelectionListId and ShortName. It is also grouped under its
 * DataItemDefinitionId. The two GetDataItemSelection overloads answer from these dictionaries, and
 * the two-argument one accepts either a definition id or a selection list id as its first
 * argument.
 */
using System;
using System.Collections.Generic;
using TPDotNetDll.Database;
using System.Data;

namespace EvroRix
{
    /// <summary>
    /// One selection row; the constructor sets every string to empty and every number to 0, so a
    /// missing column or a DBNull cell yields an empty string or 0 rather than null.
    /// </summary>
    public class DataItemSelection
    {
        public string DISelectionId { get; set; }
        public string DataItemDefinitionId { get; set; }
        public string ShortName { get; set; }
        public string SelectionValue { get; set; }
        public int InvokeGenerator { get; set; }
        public int DefaultSel { get; set; }
        public int Visible { get; set; }
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public string HtmlName { get; set; }
        public string Description { get; set; }
        public string DisplayDescription { get; set; }
        public string CatalogId { get; set; }
        public string SelectionListId { get; set; }
        public string SelectionListName { get; set; }

        public DataItemSelection()
        {
            DISelectionId = string.Empty;
            DataItemDefinitionId = string.Empty;
            ShortName = string.Empty;
            SelectionValue = string.Empty;
            InvokeGenerator = 0;
            DefaultSel = 0;
            Visible = 0;
            Name = string.Empty;
            DisplayName = string.Empty;
            HtmlName = string.Empty;
            Description = string.Empty;
            DisplayDescription = string.Empty;
            CatalogId = string.Empty;
            SelectionListId = string.Empty;
            SelectionListName = string.Empty;
        }
    }

    public class DataItemSelections
    {
        /// <summary>
        /// Keyed by DISelectionId; a repeated id among kept rows makes Add throw and ends the load.
        /// </summary>
        private Dictionary<string, DataItemSelection> _dataItemSelectionDict = new Dictionary<string, DataItemSelection>();
        /// <summary>
        /// Keyed by (DataItemDefinitionId, ShortName); a short name must be unique within one
        /// definition, or Add throws.
        /// </summary>
        private Dictionary<Tuple<string, string>, DataItemSelection> _dataItemDefinitionIdSelectioinShortNameToDataItemSelectionDict = new Dictionary<Tuple<string, string>, DataItemSelection>();
        /// <summary>
        /// Keyed by (SelectionListId, ShortName), only for rows that have a list id; a short name
        /// must not repeat within one list.
        /// </summary>
        private Dictionary<Tuple<string, string>, DataItemSelection> _selectionListIdSelectionShortNameToDataItemSelectionDict = new Dictionary<Tuple<string, string>, DataItemSelection>();
        /// <summary>
        /// Definition id to the DISelectionIds of its selections, in table row order.
        /// </summary>
        private Dictionary<string, List<string>> _dataItemDefinitionIdToSelectionIdsDict = new Dictionary<string, List<string>>();

        public DataItemSelections(Connections connections, Catalogs catalogs)
        {
            SetDefaultValues(connections, catalogs);
        }
        private void Clear()
        {
            _dataItemSelectionDict.Clear();
            _dataItemDefinitionIdSelectioinShortNameToDataItemSelectionDict.Clear();
            _selectionListIdSelectionShortNameToDataItemSelectionDict.Clear();
            _dataItemDefinitionIdToSelectionIdsDict.Clear();
        }

        private void SetDefaultValues(Connections connections, Catalogs catalogs)
        {
            // Empties the four indexes so they hold only the rows read next.
            Clear();

            string queryString = "SELECT * FROM DataItemSelections";

            DataTable dt = Recordset.ReadDataTable(connections.Connection, queryString);
            FillDataItemSelections(dt, catalogs);
        }

        private void FillDataItemSelections(DataTable dt, Catalogs catalogs)
        {
            // A null table leaves all indexes empty, so both lookups return null.
            if (dt == null)  return;

            foreach (DataRow dr in dt.Rows)
            {
                DataItemSelection dataItemSelection = new DataItemSelection();
                // Matching is by exact column name; unmatched columns are ignored, and DBNull
                // cells keep the constructor's empty or zero value.
                foreach (DataColumn dc in dt.Columns)
                {
                    if ((dr[dc] != DBNull.Value))
                    {
                        if ((dc.ColumnName == "DISelectionId"))
                        {
                            dataItemSelection.DISelectionId = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "DataItemDefinitionId"))
                        {
                            dataItemSelection.DataItemDefinitionId = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "ShortName"))
                        {
                            dataItemSelection.ShortName = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "SelectionValue"))
                        {
                            dataItemSelection.SelectionValue = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "InvokeGenerator"))
                        {
                            // The cell's text is parsed with the invariant culture, so 1 gives 1,
                            // and non-integer text throws FormatException and ends the load.
                            dataItemSelection.InvokeGenerator = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if ((dc.ColumnName == "DefaultSel"))
                        {
                            dataItemSelection.DefaultSel = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if ((dc.ColumnName == "Visible"))
                        {
                            dataItemSelection.Visible = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if ((dc.ColumnName == "Name"))
                        {
                            dataItemSelection.Name = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "DisplayName"))
                        {
                            dataItemSelection.DisplayName = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "HtmlName"))
                        {
                            dataItemSelection.HtmlName = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "Description"))
                        {
                            dataItemSelection.Description = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "DisplayDescription"))
                        {
                            dataItemSelection.DisplayDescription = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "CatalogId"))
                        {
                            dataItemSelection.CatalogId = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "SelectionListId"))
                        {
                            dataItemSelection.SelectionListId = (dr[dc]).ToString();
                        }
                        else if ((dc.ColumnName == "SelectionListName"))
                        {
                            dataItemSelection.SelectionListName = (dr[dc]).ToString();
                        }
                    }
                }

                // A row is kept only when its CatalogId resolves to a catalog; the CatalogId is an
                // empty string if the cell was null. Rows that fail this test reach no index.
                if (catalogs.GetCatalog(dataItemSelection.CatalogId) != null)
                {
                    _dataItemSelectionDict.Add(dataItemSelection.DISelectionId, dataItemSelection);

                    // Unset strings are empty, so two kept rows that both lack
                    // DataItemDefinitionId and ShortName share the key of two empty strings, and
                    // the second Add throws.
                    var tupleKey = new Tuple<string, string>(dataItemSelection.DataItemDefinitionId, dataItemSelection.ShortName);
                    _dataItemDefinitionIdSelectioinShortNameToDataItemSelectionDict.Add(tupleKey, dataItemSelection);

                    // A row with no SelectionListId is not indexed by selection list.
                    if (!string.IsNullOrEmpty(dataItemSelection.SelectionListId))
                    {
                        var tupleKey2 = new Tuple<string, string>(dataItemSelection.SelectionListId, dataItemSelection.ShortName);
                        _selectionListIdSelectionShortNameToDataItemSelectionDict.Add(tupleKey2, dataItemSelection);
                    }

                    // The first selection of a definition creates its list and later ones append;
                    // three rows under one definition give a list of three ids.
                    if (_dataItemDefinitionIdToSelectionIdsDict.ContainsKey(dataItemSelection.DataItemDefinitionId))
                    {
                        _dataItemDefinitionIdToSelectionIdsDict[dataItemSelection.DataItemDefinitionId].Add(dataItemSelection.DISelectionId);
                    }
                    else
                    {
                        List<string> lstStrId = new List<string>();
                        lstStrId.Add(dataItemSelection.DISelectionId);
                        _dataItemDefinitionIdToSelectionIdsDict.Add(dataItemSelection.DataItemDefinitionId, lstStrId);
                    }
                }
            }
        }

        public DataItemSelection GetDataItemSelection(string diSelectionId)
        {
            // A null id makes ContainsKey throw; an id that is unknown or was filtered out by
            // catalog returns null.
            if (_dataItemSelectionDict.ContainsKey(diSelectionId))
            {
                return _dataItemSelectionDict[diSelectionId];
            }
            return null;
        }

        /// <summary>
        /// Tries id as a DataItemDefinitionId first and only then as a SelectionListId, so when a
        /// definition id and a list id are the same string, the definition's selection wins.
        /// </summary>
        public DataItemSelection GetDataItemSelection(string id, string diSelectionShortName)
        {
            var tupleKey = new Tuple<string, string>(id, diSelectionShortName);
            if (_dataItemDefinitionIdSelectioinShortNameToDataItemSelectionDict.ContainsKey(tupleKey))
            {
                return _dataItemDefinitionIdSelectioinShortNameToDataItemSelectionDict[tupleKey];
            }
            else if (_selectionListIdSelectionShortNameToDataItemSelectionDict.ContainsKey(tupleKey))
            {
                return _selectionListIdSelectionShortNameToDataItemSelectionDict[tupleKey];
            }
            // Null when neither index holds the pair.
            return null;
        }
    }
}
