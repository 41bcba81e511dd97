/*
 * Holds one table column's name, SQL type text and constraint flags; Globals builds lists of these
 * and GenerateQueryForTableColDefinition turns one into a column clause. When isPK is true, the
 * unique and not-null flags stay false whatever was passed, so a key column's clause carries only
 * PRIMARY KEY.
 */
using System;

namespace ValvoVex.Model
{
    public class DatabaseColumnDefinition
    {
        public string Name { get; set; }
        public string Type { get; set; }
        public bool IsPK { get; set; }
        public ForeignKey FK { get; set; }
        public bool IsUnique { get; set; }
        public bool IsNotNull { get; set; }
        public DatabaseColumnDefinition(string name, string type, bool isPK = false, ForeignKey fk = null,
                                        bool isUnique = false, bool isNotNull = false)
        {
            Name = name;
            Type = type;
            IsPK = isPK;
            FK = fk;

            if (IsPK)
            {
                isUnique = false;
                isNotNull = false;
            }
            else
            {
                IsUnique = isUnique;
                IsNotNull = isNotNull;
            }
        }
    }
}
