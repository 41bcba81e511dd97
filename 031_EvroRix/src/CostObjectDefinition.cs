/*
 * Holds one row of the CostObjectDefinitions table, filled by
 * CostObjectDefinitions.FillCostObjectDefinitions. The flag and version properties are long but
 * are filled through Convert.ToInt32, so their values stay within int range. CreationDate is
 * parsed from the column's text, and NULL columns leave null strings, zeros and DateTime.MinValue.
 */
using System;

namespace EvroRix
{
    public class CostObjectDefinition
    {
        #region Page Properties
        public string CostObjectDefinitionId { get; set; }
        public string CatalogId { get; set; }
        public long IsFolder { get; set; }
        public string Name { get; set; }
        public string Type { get; set; }
        public long Version { get; set; }
        public string FamilyName { get; set; }
        public string Author { get; set; }
        public DateTime CreationDate { get; set; }
        public string Status { get; set; }
        public string Expiration { get; set; }
        public string LargeIcon { get; set; }
        public string SmallIcon { get; set; }
        public string FamilyShortName { get; set; }
        public string ShortName { get; set; }
        public string WrapperLink { get; set; }
        public long IsParent { get; set; }
        public long IsBeta { get; set; }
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
