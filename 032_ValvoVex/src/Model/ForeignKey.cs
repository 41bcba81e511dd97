/*
 * Names the table and column that a column refers to; GenerateQueryForTableColDefinition writes
 * both into a REFERENCES clause.
 */
namespace ValvoVex.Model
{
    public class ForeignKey
    {
        public string TableName { get; set; }
        public string ColumnName { get; set; }
        public ForeignKey(string tableName, string colName)
        {
            TableName = tableName;
            ColumnName = colName;
        }
    }
}
