using System;

namespace ValvoVex.Model
{
    /// <summary>
    /// One condition of a WHERE clause: [Field] Operator @value, joined to the others by its Logic
    /// (Globals.QUERYCONDITION_LOGIC_AND or _OR). Type is the column's type; Order is the
    /// condition's place in a chain of filters.
    /// </summary>
    public class QueryCondition
    {
        public string Field { get; set; }
        public string Operator { get; set; }
        public object Value { get; set; }
        public string Logic { get; set; }
        public Type Type { get; set; }
        public int Order { get; set; }
    }
}
