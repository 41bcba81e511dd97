/*
 * Loads every row of the CostObjectDefinitions table once, in the constructor, and keeps those
 * that belong to a known catalog. Each row is copied into a CostObjectDefinition and then checked
 * against the Catalogs passed in. Rows whose CatalogId GetCatalog cannot find are dropped, so only
 * definitions of the latest catalog versions survive. Kept definitions are indexed twice, by id
 * and by ShortName. CostObjectInputDefinitions filters its own rows through the id index, so the
 * loaders must be built in the order catalogs, definitions, inputs.
 */
using System.Collections.Generic;
using System.Data;
using TPDotNetDll.Database;
using ValvoVex;

namespace EvroRix
{
    public class CostObjectDefinitions
    {
        #region Protected Attributes
        /// <summary>
        /// Id index, used by GetCostObjectDefinition and, through it, by CostObjectInputDefinitions
        /// to filter inputs.
        /// </summary>
        private Dictionary<string, CostObjectDefinition> _defIdToCoDefDict = new Dictionary<string, CostObjectDefinition>();
        /// <summary>
        /// ShortName index. ShortName must be unique across all kept definitions, because Add
        /// throws on a repeat.
        /// </summary>
        private Dictionary<string, CostObjectDefinition> _defShortNameToCoDefDict = new Dictionary<string, CostObjectDefinition>();
        #endregion

        #region Page Properties
        #endregion

        #region Public Methods/Properties

        #endregion

        #region Constructor/Destructor
        /// <summary>
        /// catalogs must already be loaded. It is consulted for each row and is not stored.
        /// </summary>
        public CostObjectDefinitions(Connections connections, Catalogs catalogs)
        {
            SetDefaultValues(connections, catalogs);
        }
        #endregion

        #region Protected Methods/Properties
        #endregion

        #region Private Methods/Properties

        private void Clear()
        {
            _defIdToCoDefDict.Clear();
            _defShortNameToCoDefDict.Clear();
        }


        private void SetDefaultValues(Connections connections, Catalogs catalogs)
        {
            Clear();

            string sql = "SELECT * FROM CostObjectDefinitions";
            DataTable table = Recordset.ReadDataTable(connections.Connection, sql);
            FillCostObjectDefinitions(table, catalogs);
        }
        /// <summary>
        /// A null table leaves both indexes empty. Columns are matched by exact name, and any other
        /// column is ignored.
        /// </summary>
        private void FillCostObjectDefinitions(DataTable dt, Catalogs catalogs)
        {
            if (dt == null)
            {
                return;
            }


            foreach (DataRow row in dt.Rows)
            {
                CostObjectDefinition coDefinition = new CostObjectDefinition();
                foreach (DataColumn column in dt.Columns)
                {
                    if (row[column] != System.DBNull.Value)
                    {
                        if (column.ColumnName == "CostObjectDefinitionId")
                        {
                            coDefinition.CostObjectDefinitionId = row[column].ToString();
                        }
                        else if (column.ColumnName == "CatalogId")
                        {
                            coDefinition.CatalogId = row[column].ToString();
                        }
                        else if (column.ColumnName == "IsFolder")
                        {
                            // Integer flags are parsed as Int32 with the invariant culture and
                            // widened to long: "1" gives 1. A value outside int range throws
                            // OverflowException.
                            coDefinition.IsFolder = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "Name")
                        {
                            coDefinition.Name = row[column].ToString();
                        }
                        else if (column.ColumnName == "Type")
                        {
                            coDefinition.Type = row[column].ToString();
                        }
                        else if (column.ColumnName == "Version")
                        {
                            coDefinition.Version = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "FamilyName")
                        {
                            coDefinition.FamilyName = row[column].ToString();
                        }
                        else if (column.ColumnName == "Author")
                        {
                            coDefinition.Author = row[column].ToString();
                        }
                        else if (column.ColumnName == "CreationDate")
                        {
                            // The date is rebuilt from the column's text and parsed with the
                            // invariant culture. Text that does not parse throws FormatException.
                            coDefinition.CreationDate = System.Convert.ToDateTime(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "Status")
                        {
                            coDefinition.Status = row[column].ToString();
                        }
                        else if (column.ColumnName == "Expiration")
                        {
                            coDefinition.Expiration = row[column].ToString();
                        }
                        else if (column.ColumnName == "LargeIcon")
                        {
                            coDefinition.LargeIcon = row[column].ToString();
                        }
                        else if (column.ColumnName == "SmallIcon")
                        {
                            coDefinition.SmallIcon = row[column].ToString();
                        }
                        else if (column.ColumnName == "FamilyShortName")
                        {
                            coDefinition.FamilyShortName = row[column].ToString();
                        }
                        else if (column.ColumnName == "ShortName")
                        {
                            coDefinition.ShortName = row[column].ToString();
                        }
                        else if (column.ColumnName == "WrapperLink")
                        {
                            coDefinition.WrapperLink = row[column].ToString();
                        }
                        else if (column.ColumnName == "IsParent")
                        {
                            coDefinition.IsParent = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "IsBeta")
                        {
                            coDefinition.IsBeta = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                    }
                }

                // Only definitions whose catalog is known get indexed. A definition whose
                // CatalogId column was NULL passes a null id, which makes GetCatalog throw
                // ArgumentNullException.
                if (catalogs.GetCatalog(coDefinition.CatalogId) != null)
                {
                    // Both indexes receive the same object. A repeated id or ShortName makes Add
                    // throw ArgumentException, and a null ShortName makes the second Add throw
                    // ArgumentNullException.
                    _defIdToCoDefDict.Add(coDefinition.CostObjectDefinitionId, coDefinition);
                    _defShortNameToCoDefDict.Add(coDefinition.ShortName, coDefinition);
                }
            }
        }

        /// <summary>
        /// Returns null for an id that was not kept, including an id whose catalog was not loaded.
        /// </summary>
        public CostObjectDefinition GetCostObjectDefinition(string coDefId)
        {
            if (_defIdToCoDefDict.ContainsKey(coDefId))
            {
                return _defIdToCoDefDict[coDefId];
            }
            return null;
        }

        /// <summary>
        /// Returns null for an unknown ShortName. A null argument makes ContainsKey throw
        /// ArgumentNullException.
        /// </summary>
        public CostObjectDefinition GetCostObjectDefinitionByShortName(string coDefShortName)
        {
            if (_defShortNameToCoDefDict.ContainsKey(coDefShortName))
            {
                return _defShortNameToCoDefDict[coDefShortName];
            }
            return null;

        }



        #endregion
    }
}
