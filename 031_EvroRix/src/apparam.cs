/*
 * Holds application parameters mapped to JSON by Newtonsoft.Json under the camelCase names given
 * in the JsonProperty attributes: three strings and a list of LinkedFindingContent entries, each
 * with four string fields.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace EvroRix
{
    public class AppParameter
    {
        [JsonProperty("findingFileName")]
        public string FindingFileName { get; set; }
        [JsonProperty("defaultFindingId")]
        public string DefaultFindingId { get; set; }
        [JsonProperty("defaultFindingContentId")]
        public string DefaultFindingContentId { get; set; }

        [JsonProperty("linkedFindingContents")]
        public List<LinkedFindingContent> LinkedFindingContents { get; set; }

        /// <summary>
        /// Starts every field empty rather than null, so serialization writes empty values and
        /// callers can add to the list at once.
        /// </summary>
        public AppParameter()
        {
            FindingFileName = "";
            DefaultFindingId = "";
            DefaultFindingContentId = "";
            LinkedFindingContents = new List<LinkedFindingContent>();
        }

        /// <summary>
        /// Returns to the constructor's state but keeps the same list instance.
        /// </summary>
        public void Clear()
        {
            FindingFileName = "";
            DefaultFindingId = "";
            DefaultFindingContentId = "";
            LinkedFindingContents.Clear();
        }

    }

    public class LinkedFindingContent
    {
        [JsonProperty("linkedFindingContentId")]
        public string LinkedFindingContentId { get; set; }
        [JsonProperty("linkedCostObject")]
        public string LinkedCostObject { get; set; }
        [JsonProperty("linkedItemType")]
        public string LinkedItemType { get; set; }
        [JsonProperty("linkedItemName")]
        public string LinkedItemName { get; set; }
    }
}
