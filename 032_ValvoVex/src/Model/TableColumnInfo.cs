/*
 * Describes one column by name and .NET type; DistinctValues stays null until a caller assigns a
 * list.
 */
using System;
using System.Collections.Generic;

namespace ValvoVex.Model
{
    public class TableColumnInfo
    {
        public string Name { get; set; }
        public Type Type { get; set; }
        public List<object> DistinctValues { get; set; }
    }
}
