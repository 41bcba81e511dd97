/*
 * Loads every row of the CostObjectInputDefinitions table once, in the constructor. It keeps the
 * inputs whose parent definition is known to the CostObjectDefinitions passed in, so inputs under
 * dropped catalogs disappear as well. Each kept input is indexed by its own id, by the pair of
 * parent definition id and ShortName, and by DisplayName, which several inputs may share. Lookups
 * by id or by pair return one input or null. The display-name lookup scans all kept inputs and
 * returns a list, which is empty when nothing matches.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TPDotNetDll.Database;
using ValvoVex;

namespace EvroRix
{
    public class CostObjectInputDefinitions
    {
        #region Protected Attributes
        /// <summary>
        /// Every kept input, keyed by CostObjectInputDefinitionId.
        /// </summary>
        private Dictionary<string, CostObjectInputDefinition> _coInputDefDict = new Dictionary<string, CostObjectInputDefinition>();
        /// <summary>
        /// Keyed by (CostObjectDefinitionId, ShortName). Tuple compares its items by value, so a
        /// new tuple built from the same two strings finds the entry. ShortName therefore only has
        /// to be unique within one definition, and two definitions may each have an input with the
        /// ShortName Length.
        /// </summary>
        private Dictionary<Tuple<string, string>, CostObjectInputDefinition> _coDefInputShortNameToCoInputDefDict = new Dictionary<Tuple<string, string>, CostObjectInputDefinition>();
        /// <summary>
        /// Maps a DisplayName to the ids of all kept inputs carrying it, in load order. Inputs with
        /// a null DisplayName are left out.
        /// </summary>
        private Dictionary<string, List<string>> _coInputDefDisplayNameToIdsDict = new Dictionary<string, List<string>>();
        #endregion

        #region Page Properties
        #endregion

        #region Public Methods/Properties

        #endregion

        #region Constructor/Destructor
        /// <summary>
        /// costObjectDefinitions must be fully loaded first. It is only used to filter rows and is
        /// not stored.
        /// </summary>
        public CostObjectInputDefinitions(Connections connections, CostObjectDefinitions costObjectDefinitions)
        {
            SetDefaultValues(connections, costObjectDefinitions);
        }
        #endregion

        #region Protected Methods/Properties
        #endregion

        #region Private Methods/Properties

        private void Clear()
        {
            _coInputDefDict.Clear();
            _coDefInputShortNameToCoInputDefDict.Clear();
            _coInputDefDisplayNameToIdsDict.Clear();
        }

        private void SetDefaultValues(Connections connections, CostObjectDefinitions costObjectDefinitions)
        {
            Clear();

            string sql = "SELECT * FROM CostObjectInputDefinitions";
            DataTable table = Recordset.ReadDataTable(connections.Connection, sql);
            FillCostObjectInputDefinitions(table, costObjectDefinitions);
        }

        /// <summary>
        /// A null table leaves all three indexes empty. Each row is copied column by column,
        /// matched on exact column names, before the parent check decides whether it is kept.
        /// </summary>
        private void FillCostObjectInputDefinitions(DataTable dt, CostObjectDefinitions costObjectDefinitions)
        {
            if (dt == null)
            {
                return;
            }

            foreach (DataRow row in dt.Rows)
            {
                CostObjectInputDefinition coInputDef = new CostObjectInputDefinition();
                foreach (DataColumn column in dt.Columns)
                {
                    // NULL columns are skipped, leaving null strings and zeros in the new object.
                    if (row[column] != System.DBNull.Value)
                    {
                        if (column.ColumnName == "CostObjectInputDefinitionId")
                        {
                            coInputDef.CostObjectInputDefinitionId = row[column].ToString();
                        }
                        else if (column.ColumnName == "CostObjectDefinitionId")
                        {
                            coInputDef.CostObjectDefinitionId = row[column].ToString();
                        }
                        else if (column.ColumnName == "Name")
                        {
                            coInputDef.Name = row[column].ToString();
                        }
                        else if (column.ColumnName == "IsVisible")
                        {
                            // Integer columns are parsed as Int32 with the invariant culture: "1"
                            // gives 1. Non-integer text throws FormatException and stops the load.
                            coInputDef.IsVisible = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "DisplayName")
                        {
                            coInputDef.DisplayName = row[column].ToString();
                        }
                        else if (column.ColumnName == "ShortName")
                        {
                            coInputDef.ShortName = row[column].ToString();
                        }
                        else if (column.ColumnName == "Type")
                        {
                            coInputDef.Type = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "DefaultValue")
                        {
                            coInputDef.DefaultValue = row[column].ToString();
                        }
                        else if (column.ColumnName == "Description")
                        {
                            coInputDef.Description = row[column].ToString();
                        }
                        else if (column.ColumnName == "RiskInput")
                        {
                            coInputDef.RiskInput = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "RiskInverse")
                        {
                            coInputDef.RiskInverse = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "IsTemporal")
                        {
                            coInputDef.IsTemporal = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "Yearly")
                        {
                            coInputDef.Yearly = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "MaxValue")
                        {
                            // Double columns are parsed with the invariant culture, so the decimal
                            // separator is a dot on any machine: "2.5" gives 2.5.
                            coInputDef.MaxValue = System.Convert.ToDouble(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "MinValue")
                        {
                            coInputDef.MinValue = System.Convert.ToDouble(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "Decimals")
                        {
                            coInputDef.Decimals = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "RiskOptimistic")
                        {
                            coInputDef.RiskOptimistic = System.Convert.ToDouble(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "RiskPessimistic")
                        {
                            coInputDef.RiskPessimistic = System.Convert.ToDouble(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "RiskCalcType")
                        {
                            coInputDef.RiskCalcType = row[column].ToString();
                        }
                        else if (column.ColumnName == "SpreadType")
                        {
                            coInputDef.SpreadType = row[column].ToString();
                        }
                        else if (column.ColumnName == "Units")
                        {
                            coInputDef.Units = row[column].ToString();
                        }
                        else if (column.ColumnName == "IsSeparator")
                        {
                            coInputDef.IsSeparator = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "AllowZero")
                        {
                            coInputDef.AllowZero = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "IsGlobal")
                        {
                            coInputDef.IsGlobal = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "DisplayOrder")
                        {
                            coInputDef.DisplayOrder = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "SupportRange")
                        {
                            coInputDef.SupportRange = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "SelectionListId")
                        {
                            coInputDef.SelectionListId = row[column].ToString();
                        }
                        else if (column.ColumnName == "AutoCalculated")
                        {
                            coInputDef.AutoCalculated = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                    }
                }
                // Inputs whose parent definition was not kept are dropped here. A NULL
                // CostObjectDefinitionId makes the lookup throw ArgumentNullException.
                if (costObjectDefinitions.GetCostObjectDefinition(coInputDef.CostObjectDefinitionId) != null)
                {
                    // A repeated id makes Add throw ArgumentException before the other two indexes
                    // are touched.
                    _coInputDefDict.Add(coInputDef.CostObjectInputDefinitionId, coInputDef);

                    Tuple<string, string> coDefIdAndInputShortName = new Tuple<string, string>(coInputDef.CostObjectDefinitionId, coInputDef.ShortName);
                    // A tuple may hold a null ShortName. However, a second input with the same
                    // definition id and ShortName makes Add throw ArgumentException.
                    _coDefInputShortNameToCoInputDefDict.Add(coDefIdAndInputShortName, coInputDef);

                    // The first input with a given DisplayName creates its list, and later ones
                    // append to it: inputs "7" and "9" both named Length give Length → ["7", "9"].
                    if (coInputDef.DisplayName != null && _coInputDefDisplayNameToIdsDict.ContainsKey(coInputDef.DisplayName))
                    {
                        _coInputDefDisplayNameToIdsDict[coInputDef.DisplayName].Add(coInputDef.CostObjectInputDefinitionId);
                    }
                    else if (coInputDef.DisplayName != null)
                    {
                        List<string> coInputList = new List<string>();
                        coInputList.Add(coInputDef.CostObjectInputDefinitionId);
                        _coInputDefDisplayNameToIdsDict.Add(coInputDef.DisplayName, coInputList);
                    }
                }
            }
        }

        /// <summary>
        /// Scans every kept input and compares DisplayName with ==, so a null argument matches
        /// inputs whose DisplayName is null. The order follows dictionary enumeration. The result
        /// is a new list on each call and is never null.
        /// </summary>
        public List<CostObjectInputDefinition> GetCostObjectInputDefinitions(string displayName)
        {
            List<CostObjectInputDefinition> existingDefs = new List<CostObjectInputDefinition>();

            var selectedDefs = _coInputDefDict.Where(x => x.Value.DisplayName == displayName);
            if (selectedDefs.Any())
            {
                foreach (var def in selectedDefs)
                {
                    existingDefs.Add(def.Value);
                }
            }

            return existingDefs;
        }

        /// <summary>
        /// Returns null for an unknown id. A null id makes ContainsKey throw ArgumentNullException.
        /// </summary>
        public CostObjectInputDefinition GetCostObjectInputDefinition(string coInputDefId)
        {
            if (_coInputDefDict.ContainsKey(coInputDefId))
            {
                return _coInputDefDict[coInputDefId];
            }
            return null;
        }

        /// <summary>
        /// Builds the same kind of key used during loading, so both parts must match exactly,
        /// including case. Returns null when either part differs.
        /// </summary>
        public CostObjectInputDefinition GetCostObjectInputDefinition(string coDefinitionId, string coInputShortName)
        {
            Tuple<string, string> coDefIdAndInputShortName = new Tuple<string, string>(coDefinitionId, coInputShortName);
            if (_coDefInputShortNameToCoInputDefDict.ContainsKey(coDefIdAndInputShortName))
            {
                return _coDefInputShortNameToCoInputDefDict[coDefIdAndInputShortName];
            }
            return null;
        }



        #endregion

    }
}
