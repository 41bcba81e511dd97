/*
 * Converts between a small JSON message format and the program's in-memory values. Each message is
 * an object with "command", an optional "data" string and, for grid messages, a "TPData" array of
 * cells written as "r", "c" and "v". The writers build this text with JsonTextWriter into a
 * StringWriter. The readers walk the tokens with JsonTextReader and expect the properties in
 * exactly that order, so writers and readers must keep the same sequence. Grid writers take
 * object[,] rows of row, column and value, and can pad empty rows down to a target row count or
 * shift everything down one row under a header row.
 */
using SelectionFilter = TruePlanningXLDomain.SelectionFilter;
using TPTuple = TruePlanningXLDomain.TPTuple;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using TrueViewerDomain;

namespace TrueViewerLib
{
    /// <summary>
    /// Stateless helpers: every member is static and each call builds its own reader or writer, so
    /// calls can be made in any order.
    /// </summary>
    public class JsonTools
    {
        /// <summary>
        /// Produces {"command":cmd} or {"command":cmd,"data":data}, leaving out "data" when it is
        /// null or empty. "data" is written right after "command" because ProcessForCmdAndCmdData
        /// only looks for it in that position.
        /// </summary>
        public static string GenerateSimpleJsonCmdString(string cmd, string data)
        {
            StringWriter sw = new StringWriter();
            using (JsonTextWriter writer = new JsonTextWriter(sw))
            {
                writer.WriteStartObject();
                writer.WritePropertyName("command");
                writer.WriteValue(cmd);
                if (!string.IsNullOrEmpty(data))
                {
                    writer.WritePropertyName("data");
                    writer.WriteValue(data);
                }
                writer.WriteEndObject();
                writer.Flush();
            }
            return sw.GetStringBuilder().ToString();
        }

        /// <summary>
        /// Returns the string value of the first "command" property, or an empty string if none is
        /// found within the first eleven tokens inspected. A "command" whose value is not a string
        /// is passed over and the search goes on.
        /// </summary>
        public static string ProcessForCmd(string data)
        {
            string cmd = String.Empty;
            using (JsonTextReader reader = new JsonTextReader(new StringReader(data)))
            {
                var cnt = 0;
                while (reader.Read())
                {
                    // Bounds the scan so a large message is not walked in full; "command" has to
                    // appear near the start of the object.
                    if (cnt > 10) break;
                    if (reader.TokenType == JsonToken.PropertyName && reader.Value.ToString() == "command")
                    {
                        reader.Read();
                        if (reader.TokenType == JsonToken.String)
                        {
                            cmd = reader.Value.ToString();
                            break;
                        }
                    }
                    cnt++;
                }
            }
            return cmd;
        }

        /// <summary>
        /// Returns the command text at index 0 and, when present, the data text at index 1, using
        /// the same eleven-token limit as ProcessForCmd.
        /// </summary>
        public static List<string> ProcessForCmdAndCmdData(string data)
        {
            List<string> datas = new List<string>();
            using (JsonTextReader reader = new JsonTextReader(new StringReader(data)))
            {
                var cnt = 0;
                while (reader.Read())
                {
                    if (cnt > 10) break;
                    if (reader.TokenType == JsonToken.PropertyName && reader.Value.ToString() == "command")
                    {
                        reader.Read();
                        if (reader.TokenType == JsonToken.String)
                        {
                            datas.Add(reader.Value.ToString());
                        }

                        // "data" is only recognised when it is the very next property after the
                        // command value, which is the order the writers in this class use.
                        reader.Read();
                        if (reader.TokenType == JsonToken.PropertyName && reader.Value.ToString() == "data")
                        {
                            reader.Read();
                            if (reader.TokenType == JsonToken.String)
                            {
                                datas.Add(reader.Value.ToString());
                            }
                        }
                    }
                    cnt++;
                }
            }

            // ensure at least 2 outputs
            if (datas.Count() < 2) datas.Add(String.Empty);

            return datas;
        }

        /// <summary>
        /// Collects every cell object whose properties appear as "r", "c", "v" in that order, with
        /// "r" and "c" holding non-negative integers. For example {"r":2,"c":0,"v":"x"} gives Row
        /// 2, Column 0, Value "x".
        /// </summary>
        public static List<TPTuple> GetTuplesFromString(string data)
        {
            List<TPTuple> tupleList = new List<TPTuple>();

            JsonTextReader reader = new JsonTextReader(new StringReader(data));
            while (reader.Read())
            {
                if (reader.TokenType == JsonToken.PropertyName && reader.Value.ToString() == "r")
                {
                    var row = -1;
                    var column = -1;

                    reader.Read();
                    if (reader.TokenType == JsonToken.Integer)
                    {
                        row = Convert.ToInt32(reader.Value);
                    }
                    
                    reader.Read();
                    if (reader.TokenType == JsonToken.PropertyName && reader.Value.ToString() == "c")
                    {
                        reader.Read();
                        if (reader.TokenType == JsonToken.Integer)
                        {
                            column = Convert.ToInt32(reader.Value);
                        }

                        // Cells with a missing, non-integer or negative row or column are dropped
                        // rather than added with -1 coordinates.
                        if (row >= 0 && column >= 0)
                        {
                            reader.Read();
                            if (reader.TokenType == JsonToken.PropertyName && reader.Value.ToString() == "v")
                            {
                                reader.Read();
                                // A JSON null keeps Value null; any other token value is turned
                                // into text, so the number 5 becomes "5".
                                var tuple = new TPTuple() { Row = row, Column = column, Value = reader.Value == null ? null : reader.Value.ToString() };
                                tupleList.Add(tuple);
                            }
                        }
                    }
                }
            }
            return tupleList;
        }
        /// <summary>
        /// Writes the command, optional data and one "TPData" cell per tuple in list order, in the
        /// layout that GetTuplesFromString and GetGridFromJson read back.
        /// </summary>
        public static string GenJsonForTuples(string cmd, string cmdData, List<TPTuple> tpList)
        {
            StringWriter sw = new StringWriter();
            using (JsonTextWriter writer = new JsonTextWriter(sw))
            {
                writer.WriteStartObject();
                writer.WritePropertyName("command");
                writer.WriteValue(cmd);
                if (!String.IsNullOrEmpty(cmdData))
                {
                    writer.WritePropertyName("data");
                    writer.WriteValue(cmdData);
                }
                writer.WritePropertyName("TPData");
                writer.WriteStartArray();
                foreach (var tp in tpList)
                {
                    writer.WriteStartObject();
                    writer.WritePropertyName("r");
                    writer.WriteValue(tp.Row);
                    writer.WritePropertyName("c");
                    writer.WriteValue(tp.Column);
                    writer.WritePropertyName("v");
                    writer.WriteValue(tp.Value);
                    writer.WriteEndObject();
                }
                writer.WriteEndArray();
                writer.WriteEndObject();
                writer.Flush();
            }
            return sw.GetStringBuilder().ToString();
        }

        /// <summary>
        /// Emits the first rowCnt rows of values as cells, then adds empty cells in column 0 for
        /// each row below the highest row used, up to excelRowCnt, so every row down to that count
        /// shows up in the message.
        /// </summary>
        public static string GetJsonForSparseGrid(string cmd, string cmdData, object[,] values, int rowCnt, int excelRowCnt)
        {
            StringWriter sw = new StringWriter();
            using (JsonTextWriter writer = new JsonTextWriter(sw))
            {
                writer.WriteStartObject();
                writer.WritePropertyName("command");
                writer.WriteValue(cmd);
                if (!String.IsNullOrEmpty(cmdData))
                {
                    writer.WritePropertyName("data");
                    writer.WriteValue(cmdData);
                }
                writer.WritePropertyName("TPData");
                writer.WriteStartArray();

                // go through data, store the bottom-most row used
                int bottomRow = 0;
                for (int i = 0; i < rowCnt; i++)
                {
                    // The row is parsed from its text form for the comparison, while the cell is
                    // written with the original object; a value whose text is not an integer
                    // counts as row 0 here.
                    var row = JsonTools.CO2I(values[i, 0]);
                    if (row > bottomRow) bottomRow = row;
                    writer.WriteStartObject();
                    writer.WritePropertyName("r");
                    writer.WriteValue(values[i, 0]);
                    writer.WritePropertyName("c");
                    writer.WriteValue(values[i, 1]);
                    writer.WritePropertyName("v");
                    writer.WriteValue(values[i, 2]);
                    writer.WriteEndObject();
                }

                // go through remaining rows and fill in with empty values
                var remainRows = excelRowCnt - bottomRow;
                for(int i=0;i<remainRows;i++)
                {
                    var row = bottomRow + i + 1;
                    writer.WriteStartObject();
                    writer.WritePropertyName("r");
                    writer.WriteValue(row);
                    writer.WritePropertyName("c");
                    writer.WriteValue(0);
                    writer.WritePropertyName("v");
                    writer.WriteValue(string.Empty);
                    writer.WriteEndObject();
                }

                writer.WriteEndArray();
                writer.WriteEndObject();
                writer.Flush();
            }
            return sw.GetStringBuilder().ToString();
       }

        /// <summary>
        /// Writes each of the first rowCnt entries in the first column of values as a cell in row
        /// 0, with the entry's index as its column, so entry 3 becomes r 0, c 3.
        /// </summary>
        public static string GetJsonForHeaders(string cmd, string cmdData, object[,] values, int rowCnt)
        {
            StringWriter sw = new StringWriter();
            using (JsonTextWriter writer = new JsonTextWriter(sw))
            {
                writer.WriteStartObject();
                writer.WritePropertyName("command");
                writer.WriteValue(cmd);
                if (!String.IsNullOrEmpty(cmdData))
                {
                    writer.WritePropertyName("data");
                    writer.WriteValue(cmdData);
                }
                writer.WritePropertyName("TPData");
                writer.WriteStartArray();
                for (int i = 0; i < rowCnt; i++)
                {
                    writer.WriteStartObject();
                    writer.WritePropertyName("r");
                    writer.WriteValue(0);
                    writer.WritePropertyName("c");
                    writer.WriteValue(i);
                    writer.WritePropertyName("v");
                    writer.WriteValue(values[i,0]);
                    writer.WriteEndObject();
                }
                writer.WriteEndArray();
                writer.WriteEndObject();
                writer.Flush();
            }
            return sw.GetStringBuilder().ToString();
        }

        /// <summary>
        /// Combines the two layouts above: the headers fill row 0 and every data row is moved down
        /// by one, so the data and the padding sit below the header row.
        /// </summary>
        public static string GetJsonForSparseGridWithHeaders(string cmd, string cmdData, object[,] values, int rowCnt, int excelRowCnt, object[,] headers)
        {
            StringWriter sw = new StringWriter();
            using (JsonTextWriter writer = new JsonTextWriter(sw))
            {
                writer.WriteStartObject();
                writer.WritePropertyName("command");
                writer.WriteValue(cmd);
                if (!String.IsNullOrEmpty(cmdData))
                {
                    writer.WritePropertyName("data");
                    writer.WriteValue(cmdData);
                }
                writer.WritePropertyName("TPData");
                writer.WriteStartArray();

                // write headers
                var headerCnt = headers.GetLength(0);
                for (int i = 0; i < headerCnt; i++)
                {
                    writer.WriteStartObject();
                    writer.WritePropertyName("r");
                    writer.WriteValue(0);
                    writer.WritePropertyName("c");
                    writer.WriteValue(i);
                    writer.WritePropertyName("v");
                    writer.WriteValue(headers[i,0]);
                    writer.WriteEndObject();
                }

                // go through data, store the bottom-most row used
                int bottomRow = 0;
                // bottomRow is tracked in the unshifted numbering, while the cell is written with
                // the shifted row.
                for (int i = 0; i < rowCnt; i++)
                {
                    var row = JsonTools.CO2I(values[i, 0]);
                    if (row > bottomRow) bottomRow = row;
                    var nrow = JsonTools.CO2I(values[i, 0]) + 1;

                    writer.WriteStartObject();
                    writer.WritePropertyName("r");
                    writer.WriteValue(nrow);
                    writer.WritePropertyName("c");
                    writer.WriteValue(values[i, 1]);
                    writer.WritePropertyName("v");
                    writer.WriteValue(values[i, 2]);
                    writer.WriteEndObject();
                }

                // go through remaining rows and fill in with empty values
                var remainRows = excelRowCnt - bottomRow;
                for (int i = 0; i < remainRows; i++)
                {
                    var row = bottomRow + i + 2;
                    writer.WriteStartObject();
                    writer.WritePropertyName("r");
                    writer.WriteValue(row);
                    writer.WritePropertyName("c");
                    writer.WriteValue(0);
                    writer.WritePropertyName("v");
                    writer.WriteValue(string.Empty);
                    writer.WriteEndObject();
                }

                writer.WriteEndArray();
                writer.WriteEndObject();
                writer.Flush();
            }
            return sw.GetStringBuilder().ToString();
        }

        /// <summary>
        /// Returns the data text of a message whose command is exactly "Error", and an empty string
        /// for any other message.
        /// </summary>
        public static string GetErrorFromJson(string data)
        {
            string error = String.Empty;
            var items = ProcessForCmdAndCmdData(data);
            if (items.Count() > 1 && items[0] == "Error")
            {
                error = items[1];
            }
            return error;
        }

        /// <summary>
        /// Reads "r", "c", "v" cells in the same way as GetTuplesFromString, but into an array of
        /// rowCnt rows holding row, column and raw token value. Cells are stored in the order they
        /// are found, starting at index 0, and rows past the last cell found stay null.
        /// </summary>
        public static object[,]  GetGridFromJson(string data, int rowCnt)
        {
            // rowCnt is meant to come from GetTupleCntFromJson on the same text; every stored cell
            // begins with an "r" property, so that count is never smaller than the number of cells
            // stored.
            JsonTextReader reader = new JsonTextReader(new StringReader(data));
            object[,] values = new object[rowCnt, 3];
            var ind = 0;
            while (reader.Read())
            {
                if (reader.TokenType == JsonToken.PropertyName && reader.Value.ToString() == "r")
                {
                    var row = -1;
                    var column = -1;

                    reader.Read();
                    if (reader.TokenType == JsonToken.Integer)
                    {
                        row = Convert.ToInt32(reader.Value);
                    }

                    reader.Read();
                    if (reader.TokenType == JsonToken.PropertyName && reader.Value.ToString() == "c")
                    {
                        reader.Read();
                        if (reader.TokenType == JsonToken.Integer)
                        {
                            column = Convert.ToInt32(reader.Value);
                        }

                        if (row >= 0 && column >= 0)
                        {
                            reader.Read();
                            if (reader.TokenType == JsonToken.PropertyName && reader.Value.ToString() == "v")
                            {
                                reader.Read();
                                values[ind, 0] = row;
                                values[ind, 1] = column;
                                // The raw token value is kept without conversion, so numbers
                                // arrive as the reader's numeric types, strings as strings and
                                // JSON null as null.
                                values[ind, 2] = reader.Value;
                                ind++;
                            }
                        }
                    }
                }
            }
            return values;
        }

        /// <summary>
        /// Counts every property named "r" at any depth, including cells that the grid readers
        /// later drop for bad coordinates.
        /// </summary>
        public static int GetTupleCntFromJson(string data)
        {
            var cnt = 0;
            JsonTextReader reader = new JsonTextReader(new StringReader(data));
            while (reader.Read())
            {
                if (reader.TokenType == JsonToken.PropertyName && reader.Value.ToString() == "r")
                {
                    cnt++;
                }
            }
            return cnt;
        }

        /// <summary>
        /// Serializes any object graph to compact JSON on a single line with no indentation.
        /// </summary>
        public static string SerializeObjectCollection(object inList)
        {
            var outStr = JsonConvert.SerializeObject(inList, Formatting.None);
            return outStr;
        }

        /// <summary>
        /// Reads a JSON array into InputDef objects through Newtonsoft's default property mapping.
        /// </summary>
        public static List<InputDef> DeserializeInputDefs(string data)
        {
            return JsonConvert.DeserializeObject<List<InputDef>>(data);
        }

        /// <summary>
        /// Same as DeserializeInputDefs, but for a JSON array of MetricDef objects.
        /// </summary>
        public static List<MetricDef> DeserializeMetricDefs(string data)
        {
            return JsonConvert.DeserializeObject<List<MetricDef>>(data);
        }

        /// <summary>
        /// Same pattern for a JSON array of SelectionFilter objects.
        /// </summary>
        public static List<SelectionFilter> DeserializeSelectionFilter(string data)
        {
            return JsonConvert.DeserializeObject<List<SelectionFilter>>(data);
        }

        /// <summary>
        /// Converts an object to double by parsing its text with the current culture. Null or text
        /// that does not parse gives 0, so "abc" returns 0.
        /// </summary>
        public static double CO2D(object obj)
        {
            // convert object to double
            double output = 0;
            if (obj == null) return output;

            if (!Double.TryParse(obj.ToString(), out output))
            {
                output = 0;
            }
            return output;
        }

        /// <summary>
        /// Converts an object to int by parsing its text. Null or text that does not parse gives 0,
        /// so a boxed 7 returns 7, while "3.5" returns 0 because decimals are rejected.
        /// </summary>
        public static int CO2I(object obj)
        {
            // convert object to int
            int output = 0;
            if (obj == null) return output;

            if (!int.TryParse(obj.ToString(), out output))
            {
                output = 0;
            }
            return output;
        }

        /// <summary>
        /// Parses a response object and returns the strings in its data.tpfiles array. When a
        /// non-empty "error" property is present, it instead returns a one-item list of "Error: "
        /// followed by the message.
        /// </summary>
        public static List<string> GetFileNamesFromUrl(string data)
        {
            List<string> fNames = new List<string>();

            dynamic rss = JToken.Parse(data);
            // A missing "error" property reads as null and an empty one as "", and both lead on to
            // the file list.
            string retVal = rss["error"];
            if(!String.IsNullOrEmpty(retVal))
            {
                fNames.Add("Error: " + retVal);
                return fNames;
            }

            // Each array element is converted to string through the dynamic foreach variable, so
            // the array is expected to hold plain strings.
            foreach(string fName in (JArray) rss["data"]["tpfiles"])
            {
                fNames.Add(fName);
            }

            return fNames;
        }

    }
}
