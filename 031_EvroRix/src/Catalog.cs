/*
 * Holds one row of the Catalogs table as plain properties, filled column by column by
 * Catalogs.FillCatalogs. A property whose column is NULL keeps its default, which is null for
 * strings and 0 for integers. CreationDate holds the column's text rather than a parsed date.
 */
using System;
using TPDotNetDll.Database;
using ValvoVex;

namespace EvroRix
{
    public class Catalog
    {
        #region Page Properties

        public string CatalogId { get; set; }
        public string ShortName { get; set; }
        public string GUID { get; set; }
        public int Version { get; set; }
        public int Status { get; set; }
        public string Author { get; set; }
        public string FamilyGUID { get; set; }
        public string FamilyShortName { get; set; }
        public string CreationDate { get; set; }
        public int VisibleByDefault { get; set; }
        public int IsLicensed { get; set; }
        public int CheckSum { get; set; }
        public string Name { get; set; }
        public string FamilyName { get; set; }
        public string DisplayName { get; set; }
        public string DisplayFamilyName { get; set; }

        #endregion

        #region Public Methods/Properties
        #endregion

        #region Constructor/Destructor

        #endregion

        #region Protected Methods/Properties
        #endregion

        #region Private Methods/Properties




        #endregion

    }
}
