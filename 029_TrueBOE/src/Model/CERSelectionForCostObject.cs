/*
 * Holds one selection that links a single cost object and one of its inputs to an X-axis item and
 * a Y-axis item, each with a short name, a group name and a group short name. The cost object is
 * identified by a mapping item id, an id, a Guid, its definition name and its display name.
 * Json.NET reads and writes every property under a fixed camelCase key, and Copy produces an
 * independent duplicate.
 */
using Newtonsoft.Json;
using System;

namespace TrueBOE.Model
{
    /// <summary>
    /// Used to map a CostObject to CountingSelectionForInput
    /// </summary>
    public class CERSelectionForCostObject
    {
        /// <summary>
        /// Each JsonProperty attribute fixes the key Json.NET uses for that property, so renaming a
        /// C# property keeps the JSON format unchanged, while editing a PropertyName string stops
        /// older JSON with the previous key from loading into it.
        /// </summary>
        [JsonProperty(PropertyName = "mappingItemId")]
        public string MappingItemId { get; set; }
        [JsonProperty(PropertyName = "costObjectId")]
        public string CostObjectId { get; set; }
        [JsonProperty(PropertyName = "costObjectGuid")]
        public Guid CostObjectGuid { get; set; }
        [JsonProperty(PropertyName = "costObjectDefinitionName")]
        public string CostObjectDefinitionName { get; set; }
        [JsonProperty(PropertyName = "costObjectName")]
        public string CostObjectName { get; set; }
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
        public CERSelectionForCostObject()
        {
            // Every string starts empty and the Guid starts as Guid.Empty, so a new instance has
            // no null members, and neither does one that Json.NET builds from JSON that leaves
            // keys out; an explicit null in the JSON still overwrites the default.
            MappingItemId = string.Empty;
            CostObjectId = string.Empty;
            CostObjectGuid = Guid.Empty;
            CostObjectDefinitionName = string.Empty;
            CostObjectName = string.Empty;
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

        /// <summary>
        /// Copy Constructor
        /// </summary>
        /// <returns></returns>
        public CERSelectionForCostObject Copy()
        {
            // Builds a new instance field by field; strings are immutable and the Guid is a value
            // type, so later edits to the copy never reach the original. A property added to the
            // class must also be listed here, or the copy keeps its constructor default for it.
            return new CERSelectionForCostObject
            {
                MappingItemId = this.MappingItemId,
                CostObjectId = this.CostObjectId,
                CostObjectGuid = this.CostObjectGuid,
                CostObjectDefinitionName = this.CostObjectDefinitionName,
                CostObjectName = this.CostObjectName,
                InputName = this.InputName,
                XAxisItemName = this.XAxisItemName,
                XAxisItemShortName = this.XAxisItemShortName,
                XAxisItemGroupName = this.XAxisItemGroupName,
                XAxisItemGroupShortName = this.XAxisItemGroupShortName,
                YAxisItemName = this.YAxisItemName,
                YAxisItemShortName = this.YAxisItemShortName,
                YAxisItemGroupName = this.YAxisItemGroupName,
                YAxisItemGroupShortName = this.YAxisItemGroupShortName
            };
        }
    }
}
