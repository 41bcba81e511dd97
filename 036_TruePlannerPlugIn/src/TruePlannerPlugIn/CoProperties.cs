/*
 * Holds a set of properties in one DataTable and converts it to and from an XML string. Copying
 * duplicates the source table, and loading from XML replaces the table with one read from the
 * string.
 */
using System.Data;
using System.IO;

namespace TruePlannerPlugIn
{
    public class CoProperties
    {
        public DataTable CoPropertiesTable { get; set; }

        public CoProperties()
        {
            CoPropertiesTable = new DataTable();
            CoPropertiesTable.TableName = Globals.COPropertiesTableName;
        }

        public CoProperties(CoProperties src)
        {
            Copy(src);
        }

        public void Copy(CoProperties src)
        {
            if (src == null)
            {
                return;
            }
            // DataTable.Copy duplicates both schema and rows, so later edits to either instance do
            // not affect the other.
            CoPropertiesTable = src.CoPropertiesTable.Copy(); 
        }

        public void Clear()
        {
            CoPropertiesTable.Clear();
        }

        public string ToXMLString()
        {
            string result = string.Empty;
            using (var sw = new StringWriter())
            {
                // WriteXml without a schema argument writes only the rows, so reading back relies
                // on ReadXml inferring the columns.
                CoPropertiesTable.WriteXml(sw);
                result = sw.ToString();
            }
            return result;
        }
        
        public void FromXMLString(string xmlString)
        {
            // Clear removes rows but keeps the columns, so blank input leaves an empty table with
            // its earlier schema.
            Clear();
            if (string.IsNullOrWhiteSpace(xmlString))
            {
                return;
            }

            using (var sr = new StringReader(xmlString))
            {
                DataSet ds = new DataSet();
                ds.ReadXml(sr); 
                if (ds.Tables.Count > 0)
                {                    
                    // Only the first table read is kept, and copying detaches it from the
                    // temporary DataSet.
                    CoPropertiesTable = ds.Tables[0].Copy();
                }
            }
        }                
    }
}
