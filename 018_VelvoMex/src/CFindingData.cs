/*
 * Turns a JSON text into a DataTable of finding data: the dataGrid.types object names each column
 * and its type, and each object in the dataGrid.data array becomes one row. FromJson stores the
 * result in DataPoints, replacing any earlier table. Before parsing, a further level of XML
 * entities is replaced in the text.
 */
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace VelvoMex
{
    /// <summary>
    /// Data
    /// </summary>
    public class CFindingData
    {
        private DataTable _dataPoints;
        public DataTable DataPoints
        {
            get { return _dataPoints; }
            set { _dataPoints = value; }
        }

        public CFindingData()
        {
            // DataPoints stays null until FromJson runs; an empty input then yields an empty table
            // rather than null.
            _dataPoints = null;
        }

        /// <summary>
        /// Handle invalid characters replaced by C# XML serializer
        /// </summary>
        /// <param name="src"></param>
        /// <returns></returns>
        private string UnescapeXMLInvalidCharacters(string src)
        {
            // &amp; is replaced last so that an escaped entity loses only one level: "&amp;lt;"
            // becomes "&lt;", whereas replacing &amp; first would turn it into "<".
            return src
                .Replace("&lt;", "<")
                .Replace("&gt;", ">")
                .Replace("&apos;", "'")
                .Replace("&quot;", "\"")
                .Replace("&#xA;", "\n")
                .Replace("&amp;", "&");
        }

        public void FromJson(string jsonString)
        {
            _dataPoints = FillFindingData(jsonString);
        }

        /// <summary>
        /// Fills FindingData
        /// </summary>
        /// <param name="findingDataJsonStr"></param>
        /// <returns></returns>
        public DataTable FillFindingData(string findingDataJsonStr)
        {
            DataTable findingData = new DataTable();

            if (string.IsNullOrEmpty(findingDataJsonStr))
            {
                return findingData;
            }

            // JObject.Parse throws on text that is not a JSON object; the exception is not caught
            // here.
            JObject findingDataJsonObj = JObject.Parse(UnescapeXMLInvalidCharacters(findingDataJsonStr));

            if (findingDataJsonObj == null)
            {
                return findingData;
            }

            JObject findingDataJsonTypesObj = (JObject)findingDataJsonObj["dataGrid"]["types"];
            // The column order of the table follows the property order in types, and the same list
            // later drives row filling.
            IList<string> findingDataTypeColumnNamesList = findingDataJsonTypesObj.Properties().Select(p => p.Name).ToList();

            foreach (string columnName in findingDataTypeColumnNamesList)
            {
                string columnType = findingDataJsonTypesObj[columnName].ToString();

                // Type names are compared ignoring case, so "Double" and "DOUBLE" both give a
                // double column; any name other than double, long, date or bool gives a string
                // column.
                if (string.Compare("double", columnType, true) == 0)
                {
                    findingData.Columns.Add(columnName, typeof(double));
                }
                else if (string.Compare("long", columnType, true) == 0)
                {
                    findingData.Columns.Add(columnName, typeof(long));
                }
                else if (string.Compare("date", columnType, true) == 0)
                {
                    findingData.Columns.Add(columnName, typeof(DateTime));
                }
                else if (string.Compare("bool", columnType, true) == 0)
                {
                    findingData.Columns.Add(columnName, typeof(bool));
                }
                else
                {
                    findingData.Columns.Add(columnName, typeof(string));
                }
            }

            // Each row object is read only for the listed columns, so extra keys are ignored and
            // missing or JSON null keys leave DBNull. With types {"Age":"long","Note":"text"} and
            // a row {"Age":5}, Age gets 5L and Note stays DBNull.
            foreach (JToken findingDataJsonDataObj in (JArray)findingDataJsonObj["dataGrid"]["data"])
            {
                DataRow findingDataRow = findingData.NewRow();

                foreach (string columnName in findingDataTypeColumnNamesList)
                {
                    JToken columnToken = findingDataJsonDataObj[columnName];
                    if (columnToken != null && columnToken.Type != Newtonsoft.Json.Linq.JTokenType.Null)
                    {
                        if (findingData.Columns[columnName].DataType == typeof(double))
                        {
                            // ToObject converts the token to the column's type and throws if it
                            // cannot, for example text in a double column.
                            findingDataRow[columnName] = (double)columnToken.ToObject<double>();
                        }
                        else if (findingData.Columns[columnName].DataType == typeof(long))
                        {
                            findingDataRow[columnName] = (long)columnToken.ToObject<long>();
                        }
                        else if (findingData.Columns[columnName].DataType == typeof(DateTime))
                        {
                            findingDataRow[columnName] = columnToken.ToObject<DateTime>();
                        }
                        else if (findingData.Columns[columnName].DataType == typeof(bool))
                        {
                            findingDataRow[columnName] = columnToken.ToObject<bool>();
                        }
                        else
                        {
                            findingDataRow[columnName] = columnToken.ToObject<string>();
                        }
                    }
                }

                findingData.Rows.Add(findingDataRow);
            }

            return findingData;
        }
    }

}
