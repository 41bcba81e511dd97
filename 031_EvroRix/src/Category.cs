/*
 * Describes one grouping column by name, position and data type; a new instance has an empty name,
 * order 0 and type string.
 */
using System;
using System.Collections.ObjectModel;

namespace EvroRix
{
    public class Categories : Collection<Category>
    {
    }

    public class Category
    {
        public string Column { get; set; }
        public int Order { get; set; }
        public Type Type { get; set; }

        public Category() 
        {
            Column = string.Empty;
            Order = 0;
            Type = typeof(string);
        }
    }
}
