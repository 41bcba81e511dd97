/*
 * Task holds an identifier, a name, a date range, a key id, the DataRow the task came from and the
 * DataRows of its resources. Tasks is a list of them with lookups by Id or by KeyId. Each lookup
 * returns the first match, or null when nothing matches.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;

namespace TrueBOE.Model
{

    public class Task
    {
        public string Id { get; set; }

        public string Name { get; set; }

        public DateTime StartDate { get; set; }

        public DateTime EndDate { get; set; }

        public string KeyId { get; set; }

        public DataRow TaskRow { get; set; }
        public List<DataRow> ResRows { get; set; }

        public Task()
        {
            Id = string.Empty;
            Name = string.Empty;
            // The range starts inverted, with the start at the latest possible date and the end at
            // the earliest.
            StartDate = DateTime.MaxValue;
            EndDate = DateTime.MinValue;
            KeyId = string.Empty;
            TaskRow = null;
            // The list starts empty rather than null, so callers can add rows straight away.
            ResRows = new List<DataRow>();
        }
    }

    public class Tasks : List<Task>
    {
        public Tasks()
        {
        }
        /// <summary>
        /// Method to return a specific task
        /// </summary>
        public Task GetTask(string taskId)
        {
            // Exact, case-sensitive match; when several tasks share an Id, the one earliest in the
            // list is returned.
            return this.FirstOrDefault(x => x.Id == taskId);
        }

        public Task GetTaskByKeyId(string keyId)
        {
            return this.FirstOrDefault(x => x.KeyId == keyId);
        }

    }
}
