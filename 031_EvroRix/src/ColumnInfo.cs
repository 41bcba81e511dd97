/*
 * Describes one data column: its names, unit conversion, the input definition ids linked to it and
 * an optional compliance range whose bounds are NaN when unset. Copy gives an independent instance
 * with its own list and unit conversion. ColumnInfos keys these descriptions by string.
 */
using System.Collections.Generic;
using System.Linq;

namespace EvroRix
{
    public class ColumnInfo
    {
        public string Name { get; set; }
        public string FullName { get; set; }
        public UnitConversion UnitConversion { get; set; }
        public List<string> CostObjectInputDefinitionIds { get; set; }
        public string DefaultCostObjectInputDefinitionId { get; set; }
        public double TPCompliantMin { get; set; }
        public double TPCompliantMax { get; set; }

        public ColumnInfo()
        {
            Name = string.Empty;
            FullName = string.Empty;
            UnitConversion = new UnitConversion();
            CostObjectInputDefinitionIds = new List<string>();
            DefaultCostObjectInputDefinitionId = string.Empty;
            // NaN marks a bound as not set.
            TPCompliantMin = double.NaN;
            TPCompliantMax = double.NaN;
        }

        /// <summary>
        /// The id list and unit conversion are copied, so changing the copy's list does not touch
        /// this instance.
        /// </summary>
        public ColumnInfo Copy()
        {
            var result = new ColumnInfo
            {
                Name = Name,
                FullName = FullName,
                UnitConversion = UnitConversion.Copy()
            };
            result.CostObjectInputDefinitionIds.Clear();
            result.CostObjectInputDefinitionIds.AddRange(CostObjectInputDefinitionIds);
            result.DefaultCostObjectInputDefinitionId = DefaultCostObjectInputDefinitionId;
            result.TPCompliantMin = TPCompliantMin;
            result.TPCompliantMax = TPCompliantMax;
            return result;
        }

        public void SetDefaultValues()
        {
            Name = string.Empty;
            FullName = string.Empty;
            UnitConversion.SetDefaultValues();
            CostObjectInputDefinitionIds.Clear();
            DefaultCostObjectInputDefinitionId = string.Empty;
            TPCompliantMin = double.NaN;
            TPCompliantMax = double.NaN;
        }

        /// <summary>
        /// True only with a default input definition id and at least one bound set; e.g. Min 0 with
        /// Max NaN counts as defined.
        /// </summary>
        public bool HasTPCompliantRangeDefined()
        {
            // A null id is not equal to string.Empty, so only an empty id fails here.
            if (DefaultCostObjectInputDefinitionId == string.Empty)
                return false;

            if (double.IsNaN(TPCompliantMin) && double.IsNaN(TPCompliantMax))
                return false;

            return true;
        }
    }

    public class ColumnInfos : Dictionary<string, ColumnInfo>
    {
        IEnumerable<ColumnInfo> GetColumnInfosByKind(GlobalDefinitions.Kind kind)
        {
            // The query is lazy and filters the dictionary as it stands when enumerated.
            return this.Where(x => x.Value.UnitConversion.Kind == kind).Select(s => s.Value);
        }
    }
}
