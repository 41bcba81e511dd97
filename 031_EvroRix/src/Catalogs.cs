/*
 * Loads the catalogs from the database once, in the constructor, and serves them by CatalogId. The
 * query keeps one row per catalog Name, the one at its highest Version. Each row is copied into a
 * Catalog and stored in a dictionary. CostObjectDefinitions calls GetCatalog to decide which
 * definitions to keep, so a Catalogs instance must exist before definitions are loaded. Clear and
 * SetDefaultValues are private and called only from the constructor, so the set is never refreshed
 * afterwards.
 */
using System.Collections.Generic;
using System.Data;
using TPDotNetDll.Database;
using ValvoVex;

namespace EvroRix
{
    public class Catalogs
    {
        #region Protected Attributes
        /// <summary>
        /// Keyed by CatalogId as text and filled only by FillCatalogs.
        /// </summary>
        private Dictionary<string, Catalog> _catalogDict = new Dictionary<string, Catalog>();
        #endregion

        #region Page Properties
        #endregion

        #region Public Methods/Properties

        #endregion

        #region Constructor/Destructor
        public Catalogs(Connections connections)
        {
            SetDefaultValues(connections);
        }
        #endregion

        #region Protected Methods/Properties
        #endregion

        #region Private Methods/Properties

        private void Clear()
        {
            _catalogDict.Clear();
        }

        private void SetDefaultValues(Connections connections)
        {
            Clear();

            // The subquery finds the highest Version for each Name. Joining on CatalogId and that
            // MaxVersion keeps only the catalog row at that version. For example, if Name A has
            // versions 1 and 3, only the version 3 row is kept.
            string sql = @"SELECT * FROM Catalogs
                                  INNER JOIN (
                                               SELECT Name, CatalogId, MAX(Version) MaxVersion FROM Catalogs 
                                               GROUP BY Name
                                  ) t on t.CatalogId = Catalogs.CatalogId and t.MaxVersion = Catalogs.Version";
            DataTable table = Recordset.ReadDataTable(connections.Connection, sql);
            FillCatalogs(table);
        }

        /// <summary>
        /// A null table leaves the dictionary empty. Each row becomes one Catalog, with columns
        /// matched by exact name; columns that match no name, such as MaxVersion from the join, are
        /// ignored.
        /// </summary>
        private void FillCatalogs(DataTable dt)
        {
            if (dt == null)
            {
                return;
            }

            foreach (DataRow row in dt.Rows)
            {
                Catalog catalog = new Catalog();
                foreach (DataColumn column in dt.Columns)
                {
                    // NULL columns are skipped, so the property keeps its default.
                    if (row[column] != System.DBNull.Value)
                    {
                        if (column.ColumnName == "CatalogId")
                        {
                            catalog.CatalogId = row[column].ToString();
                        }
                        else if (column.ColumnName == "ShortName")
                        {
                            catalog.ShortName = row[column].ToString();
                        }
                        else if (column.ColumnName == "GUID")
                        {
                            catalog.GUID = row[column].ToString();
                        }
                        else if (column.ColumnName == "Version")
                        {
                            // Integer columns go through their text and Convert.ToInt32 with the
                            // invariant culture: "3" gives 3. Text that is not an integer throws
                            // FormatException and stops the load.
                            catalog.Version = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "Status")
                        {
                            catalog.Status = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "Author")
                        {
                            catalog.Author = row[column].ToString();
                        }
                        else if (column.ColumnName == "FamilyGUID")
                        {
                            catalog.FamilyGUID = row[column].ToString();
                        }
                        else if (column.ColumnName == "FamilyShortName")
                        {
                            catalog.FamilyShortName = row[column].ToString();
                        }
                        else if (column.ColumnName == "CreationDate")
                        {
                            catalog.CreationDate = row[column].ToString();
                        }
                        else if (column.ColumnName == "VisibleByDefault")
                        {
                            catalog.VisibleByDefault = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "IsLicensed")
                        {
                            catalog.IsLicensed = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "CheckSum")
                        {
                            catalog.CheckSum = System.Convert.ToInt32(row[column].ToString(), System.Globalization.CultureInfo.InvariantCulture);
                        }
                        else if (column.ColumnName == "Name")
                        {
                            catalog.Name = row[column].ToString();
                        }
                        else if (column.ColumnName == "FamilyName")
                        {
                            catalog.FamilyName = row[column].ToString();
                        }
                        else if (column.ColumnName == "DisplayName")
                        {
                            catalog.DisplayName = row[column].ToString();
                        }
                        else if (column.ColumnName == "DisplayFamilyName")
                        {
                            catalog.DisplayFamilyName = row[column].ToString();
                        }
                    }
                }
                    
                // A repeated CatalogId makes Add throw ArgumentException. A row whose CatalogId
                // was NULL leaves the key null, which makes Add throw ArgumentNullException.
                _catalogDict.Add(catalog.CatalogId, catalog);
            }
        }

        /// <summary>
        /// Returns null for an unknown id. A null id makes ContainsKey throw ArgumentNullException.
        /// </summary>
        public Catalog GetCatalog(string catalogId)
        {
            if (_catalogDict.ContainsKey(catalogId))
            {
                return _catalogDict[catalogId];
            }

            return null;
        }

        #endregion
    }
}
