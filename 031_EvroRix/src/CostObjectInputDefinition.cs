/*
 * Holds one row of the CostObjectInputDefinitions table, filled by
 * CostObjectInputDefinitions.FillCostObjectInputDefinitions. CostObjectDefinitionId ties the input
 * to its parent definition and, together with ShortName, forms the input's lookup key. The long
 * properties and Type are parsed as Int32, while MaxValue, MinValue and the two risk values are
 * parsed as doubles, all with the invariant culture. NULL columns leave null strings and zeros.
 */
using System;

namespace EvroRix
{
    public class CostObjectInputDefinition
    {
        #region Page Properties
        public string CostObjectInputDefinitionId { get; set; }
        public string CostObjectDefinitionId { get; set; }
        public string Name { get; set; }
        public long IsVisible { get; set; }
        public string DisplayName { get; set; }
        public string ShortName { get; set; }
        public int Type { get; set; }
        public string DefaultValue { get; set; }
        public string Description { get; set; }
        public long RiskInput { get; set; }
        public long RiskInverse { get; set; }
        public long IsTemporal { get; set; }
        public long Yearly { get; set; }
        public double MaxValue { get; set; }
        public double MinValue { get; set; }
        public long Decimals { get; set; }
        public double RiskOptimistic { get; set; }
        public double RiskPessimistic { get; set; }
        public string RiskCalcType { get; set; }
        public string SpreadType { get; set; }
        public string Units { get; set; }
        public long IsSeparator { get; set; }
        public long AllowZero { get; set; }
        public long IsGlobal { get; set; }
        public long DisplayOrder { get; set; }
        public long SupportRange { get; set; }
        public string SelectionListId { get; set; }
        public long AutoCalculated { get; set; }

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
