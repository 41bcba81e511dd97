// Plain stand-in of the cost tool's data item grid (part of DataSetClass): its worked-out columns, and its
// second grid, "COProperties", one row per cost object with the Include flag that the project keeps.
using System.Linq;
using System.Xml.Linq;

namespace TruePlanningApi_16_4
{
    public partial class DataSetClass
    {
        /// <summary>The data item engine's columns, which its grid options hold as "ColumnInfo".</summary>
        internal const string ItemColumns = "Kind;Item Name;Full Path;IOType;Value;Unit;Data Type;Intrinsic Type;Min;Max;Number of Decimals";

        DataSetClass _properties;

        DataSetClass Properties()
        {
            var options = new GridOptionsClass("COProperties");
            options.SetFeatureList("ColumnInfo", "Name;Indent;Full Path;Include");
            return _properties ?? (_properties = new DataSetClass(_project, options));
        }

        /// <summary>
        /// A cost object's own row is kind 0 (framework) and stands for its EstimatedCost output; its inputs are
        /// kind 1 and its metrics kind 2. Data types are numbered as the catalog numbers them. Null for other columns.
        /// </summary>
        object ItemCell(int row, string column)
        {
            XElement e = _rows[row];
            string typeName = e.Name == "CostObject" ? "Currency" : (string)e.Attribute("DataType") ?? "Number";
            XElement type = CatalogDataSet.Catalog.Elements("DataType").FirstOrDefault(t => (string)t.Attribute("ShortName") == typeName);
            switch (column)
            {
                case "Kind": return e.Name == "Input" ? 1 : e.Name == "Metric" ? 2 : 0;
                case "Item Name": return e.Name == "CostObject" ? "EstimatedCost" : (string)e.Attribute("Name");
                case "IOType": return e.Name == "Input" ? 0 : 1;
                case "Data Type": return (string)type?.Attribute("ValueType") ?? "2";
                case "Intrinsic Type": return (string)type?.Attribute("IsNumeric") == "0" ? 8 : (string)type?.Attribute("ValueType") == "1" ? 3 : 5;
                case "Number of Decimals": return (string)type?.Attribute("NumDecimals") ?? "0";
                default: return null;
            }
        }
    }
}
