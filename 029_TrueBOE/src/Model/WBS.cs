/*
 * WbsAttributes maps each WBS id to a list of (attribute name, WbsAttribute) pairs, where each
 * attribute has a type string and a value. Lookups compare names without regard to case and return
 * null when the id or the name is absent. HasAttribute and CovertToDataTable treat the first
 * entry's list as the schema for every entry, so all entries are expected to carry the same
 * attribute names. HasUniqueTaskIds and CovertToDataTable read every entry in turn.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;

namespace TrueBOE.Model
{
    public class WbsAttribute
    {
        public string Type { get; set; }
        public object Value { get; set; }

        public WbsAttribute()
        {
            Type = string.Empty;
            Value = null;
        }

        /// <summary>
        /// A shallow copy: the new attribute points to the same Value object.
        /// </summary>
        public WbsAttribute Copy()
        {
            return new WbsAttribute()
            {
                Type = Type,
                Value = Value
            };
        }
    }

    public class WbsAttributes : Dictionary<string, List<Tuple<string, WbsAttribute>>>
    {
        public WbsAttributes() : base()
        {
        }

        /// <summary>
        /// Returns the stored list itself, so changes made to it change the dictionary; an unknown
        /// id gives null.
        /// </summary>
        public List<Tuple<string, WbsAttribute>> GetAttributes(string wbsId)
        {
            if ((this != null) && (ContainsKey(wbsId)))
            {
                return this[wbsId];
            }
            return null;
        }

        public WbsAttribute GetAttribute(string wbsId, string attributeName)
        {
            List<Tuple<string, WbsAttribute>> tupleList = GetAttributes(wbsId);
            if (tupleList == null)
            {
                return null;
            }

            return GetAttribute(tupleList, attributeName);
        }

        public WbsAttribute GetAttribute(List<Tuple<string, WbsAttribute>> tupleList,
            string attributeName)
        {
            if (tupleList == null)
            {
                return null;
            }

            // Case-insensitive match, so "TaskId" finds "taskid"; when a name repeats, only the
            // first pair counts.
            var attribute = tupleList.FirstOrDefault(x => string.Compare(x.Item1, attributeName, ignoreCase: true) == 0);
            if (attribute == null)
            {
                return null;
            }
            return attribute.Item2;
        }

        /// <summary>
        /// Only the first entry in the dictionary's enumeration order is checked; an empty
        /// dictionary returns false.
        /// </summary>
        public bool HasAttribute(string attributeName)
        {
            if((this == null) ||(Count == 0))
            {
                return false;
            }

            var attribute = this.First().Value.FirstOrDefault(x => string.Compare(x.Item1, attributeName, ignoreCase: true) == 0);
            if (attribute != null)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns false when the first entry lacks either the task id attribute or the
        /// task-or-resource attribute. Each entry must carry the task-or-resource attribute, and
        /// each task entry must carry a task id. For example, if the entries are Task id 5,
        /// Resource id 5 and Task id 5, the result is false at the third entry.
        /// </summary>
        public bool HasUniqueTaskIds()
        {
            if ((!HasAttribute(NameDefinition.ATTRIBUTE_TASKID)) || (!HasAttribute(NameDefinition.ATTRIBUTE_TASKORRESOURCE)))
            {
                return false;
            }

            // Values are compared as boxed objects, so the string "5" and the number 5.0 count as
            // different ids.
            HashSet<object> hashSet = new HashSet<object>();
            foreach (var entry in this)
            {
                var tupleList = entry.Value;

                // Resource tasks are always unique in BOE; we only need to verify task uniqueness
                var attribute = tupleList.FirstOrDefault(x => string.Compare(x.Item1, NameDefinition.ATTRIBUTE_TASKORRESOURCE, ignoreCase: true) == 0);
                // The task-or-resource value is converted with ToString and compared without
                // regard to case.
                if (string.Compare(attribute.Item2.Value.ToString(), NameDefinition.ATTRIBUTE_VALUE_TASK, ignoreCase: true) == 0)
                {
                    var taskIdAttribute = tupleList.FirstOrDefault(x => string.Compare(x.Item1, NameDefinition.ATTRIBUTE_TASKID, ignoreCase: true) == 0);
                    var taskId = taskIdAttribute.Item2.Value;
                    // Task
                    if (hashSet.Contains(taskId))
                    {
                        return false;
                    }

                    hashSet.Add(taskId);
                }
            }
            return true;
        }

        /// <summary>
        /// Returns null, not an empty table, when there are no entries. Columns come from the first
        /// entry, after a leading string column that holds each entry's key.
        /// </summary>
        public DataTable CovertToDataTable()
        {
            if (Count == 0)
            {
                return null;
            }

            DataTable dataTable = new DataTable();

            // Add a row ID
            dataTable.Columns.Add(NameDefinition.MappingItemID, typeof(string));

            var tuples = this.First().Value;
            foreach (var tuple in tuples)
            {
                Type fieldType;
                // The type names are matched exactly and with case. Any other type throws before
                // any row is built.
                if(tuple.Item2.Type == "Text")
                {
                    fieldType = typeof(string);
                }
                else if (tuple.Item2.Type == "Number")
                {
                    fieldType = typeof(double);
                }
                else
                {
                    throw new Exception("Invalide data type: " + tuple.Item2.Type);
                }

                dataTable.Columns.Add(tuple.Item1, fieldType);
            }

            foreach (var entry in this)
            {
                DataRow dataRow = dataTable.NewRow();

                string key = entry.Key;

                // Add a row ID
                dataRow[NameDefinition.MappingItemID] = key;

                foreach (var tuple in entry.Value)
                {
                    // Each value goes into the column of the same name. An attribute missing from
                    // an entry leaves that cell at its DBNull default.
                    dataRow[tuple.Item1] = tuple.Item2.Value;
                }

                dataTable.Rows.Add(dataRow);
            }

            return dataTable;
        }
    }
}
