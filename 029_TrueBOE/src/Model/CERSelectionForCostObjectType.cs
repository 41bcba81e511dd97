/*
 * Holds a mapping for a whole cost object definition rather than one cost object: the definition
 * name, the input name, and the X- and Y-axis item and group names with their short names. It has
 * the same axis fields and JSON keys as CERSelectionForCostObject, but no id, Guid or mapping item
 * id, and no Copy method.
 */
using Newtonsoft.Json;

namespace TrueBOE.Model
{
    /// <summary>
    /// Used for mapping CostObjectDefinition to input
    /// </summary>
    public class CERSelectionForCostObjectType
    {
        /// <summary>
        /// These PropertyName strings match the keys CERSelectionForCostObject uses for the same
        /// fields, so both types store shared fields under identical JSON names.
        /// </summary>
        [JsonProperty(PropertyName = "costObjectDefinitionName")]
        public string CostObjectDefinitionName { get; set; }
        [JsonProperty(PropertyName = "inputName")]
        public string InputName { get; set; }
        [JsonProperty(PropertyName = "xAxisItemName")]
        public string XAxisItemName { get; set; }
        [JsonProperty(PropertyName = "xAxisItemShortName")]
        public string XAxisItemShortName { get; set; }

        [JsonProperty(PropertyName = "xAxisItemGroupName")]
        public string XAxisItemGroupName { get; set; }
        [JsonProperty(PropertyName = "xAxisItemGroupShortName")]
        public string XAxisItemGroupShortName { get; set; }

        [JsonProperty(PropertyName = "yAxisItemName")]
        public string YAxisItemName { get; set; }
        [JsonProperty(PropertyName = "yAxisItemShortName")]
        public string YAxisItemShortName { get; set; }

        [JsonProperty(PropertyName = "yAxisItemGroupName")]
        public string YAxisItemGroupName { get; set; }
        [JsonProperty(PropertyName = "yAxisItemGroupShortName")]
        public string YAxisItemGroupShortName { get; set; }
        /// <summary>
        /// Constructor
        /// </summary>
        public CERSelectionForCostObjectType()
        {
            // Empty-string defaults keep every property non-null on a new instance and for keys
            // missing from deserialized JSON.
            CostObjectDefinitionName = string.Empty;
            InputName = string.Empty;
            XAxisItemName = string.Empty;
            XAxisItemShortName = string.Empty;
            XAxisItemGroupName = string.Empty;
            XAxisItemGroupShortName = string.Empty;
            YAxisItemName = string.Empty;
            YAxisItemShortName = string.Empty;
            YAxisItemGroupName = string.Empty;
            YAxisItemGroupShortName = string.Empty;
        }
    }
}
