/*
 * Stores a Pattern in a JSON-ready form: its CO type list plus a sorted category-to-percentage map
 * for each dynamic WBS id, with Id and Name left out of JSON. Both constructors call Reset first,
 * so the collections are never null.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace EMViewerLib.Domain
{
    public class PatternDB
    {
        [JsonIgnore]
        public Guid Id { get; set; }

        [JsonIgnore]
        public string Name { get; set; }

        public List<string> COTypesList { get; set; }

        // Key = DynamicWbsId, SortedList of categories and percentages
        public SortedDictionary<string, SortedDictionary<string, double>> DynamicIdToAssignments { get; set; }

        public PatternDB()
        {
            Reset();
        }

        public PatternDB(Pattern pattern)
        {
            Reset();
            // A null pattern leaves an empty object whose Id stays Guid.Empty.
            if (pattern == null) return;

            Id = Guid.NewGuid();
            Name = pattern.Name;
            COTypesList.AddRange(pattern.COTypesList);

            foreach (var elem in pattern.GetPatternElements())
            {
                var list = new SortedDictionary<string, double>(elem.Value.WbsAssignmentElements);
                // Add throws if two elements share a DynamicWbsId.
                DynamicIdToAssignments.Add(elem.Value.DynamicWbsId, list);
            }
        }

        private void Reset()
        {
            Id = Guid.Empty;
            Name = string.Empty;
            COTypesList = new List<string>();
            DynamicIdToAssignments = new SortedDictionary<string, SortedDictionary<string, double>>();
        }
    }
}
