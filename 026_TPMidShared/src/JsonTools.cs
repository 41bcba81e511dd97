/*
 * Builds and parses messages shaped as {"command":…, "data":…, "TPData":[{"r":…,"c":…,"v":…}, …]}
 * with Newtonsoft's streaming writer and reader. The writers emit the envelope and, for grids, a
 * flat list of cells. The readers walk tokens in order and expect the same property order: command
 * then data, and r, c, v within a cell. GetCSVDataFromJson chains GetTupleCntFromJson (to size an
 * array) and GetGridFromJson (to fill it) before rendering quoted CSV lines. CO2I and CO2D turn
 * loosely typed cell values into numbers, falling back to 0.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using TruePlanningXLDomain;

namespace TPMidShared
{
    public class JsonTools
    {
        /// <summary>
        /// Writes {"command":cmd}, adding "data" only when data is non-empty. A null or empty data
        /// therefore leaves the property out, which ProcessForCmdAndCmdData later reports as an
        /// empty string.
        /// </summary>
        public static string GenerateSimpleJsonCmdString(string cmd, string data)
        {
            StringWriter sw = new StringWriter();
            using (JsonTextWriter writer = new JsonTextWriter(sw))
            {
                writer.WriteStartObject();
                writer.WritePropertyName(JsonTags.JT_Command);
                writer.WriteValue(cmd);
                if (!String.IsNullOrEmpty(data))
                {
                    writer.WritePropertyName(JsonTags.JT_Data);
                    writer.WriteValue(data);
                }
                writer.WriteEndObject();
                writer.Flush();
            }
            return (sw.GetStringBuilder().ToString());
        }

        /// <summary>
        /// Returns the string value of the first "command" property, or an empty string if none is
        /// found in time. A command whose value is not a string is skipped and scanning goes on.
        /// </summary>
        public static String ProcessForCmd(String data)
        {
            String retVal = String.Empty;
            using (JsonTextReader tr = new JsonTextReader(new StringReader(data)))
            {
                int cnt = 0;
                while (tr.Read())
                {
                    // The counter is checked before it is incremented, so only about the first
                    // eleven tokens are examined; the value read right after a property name is
                    // not counted. In {"command":"X"} the property is token 2, well inside the
                    // limit, while a command placed after a large TPData array is never found.
                    if (cnt > 10)
                    {
                        break;
                    }

                    if (tr.TokenType == JsonToken.PropertyName)
                    {
                        if (tr.Value.ToString() == JsonTags.JT_Command)
                        {
                            tr.Read();
                            if (tr.TokenType == JsonToken.String)
                            {
                                retVal = tr.Value.ToString();
                                break;
                            }
                        }
                    }
                    cnt++;
                }
            }
            return retVal;
        }

        /// <summary>
        /// Returns [command, data] and expects "data" to come right after the command value. If
        /// data is missing, non-string or placed elsewhere, the list is padded with an empty
        /// string. If the command value is not a string but data is, data ends up at index 0.
        /// </summary>
        public static List<String> ProcessForCmdAndCmdData(String data)
        {
            List<String> retVal = new List<string>();
            using (JsonTextReader tr = new JsonTextReader(new StringReader(data)))
            {
                int cnt = 0;
                while (tr.Read())
                {
                    if (cnt > 10)
                    {
                        break;
                    }

                    if (tr.TokenType == JsonToken.PropertyName)
                    {
                        if (tr.Value.ToString() == JsonTags.JT_Command)
                        {
                            tr.Read();
                            if (tr.TokenType == JsonToken.String)
                            {
                                retVal.Add(tr.Value.ToString());
                            }

                            tr.Read();
                            if (tr.TokenType == JsonToken.PropertyName)
                            {
                                if (tr.Value.ToString() == JsonTags.JT_Data)
                                {
                                    tr.Read();
                                    if (tr.TokenType == JsonToken.String)
                                    {
                                        retVal.Add(tr.Value.ToString());
                                    }
                                }
                            }
                        }
                    }
                    cnt++;
                }
            }
            // Pads once only. A message with no command at all yields the one-element list [""],
            // which is why GetErrorFromJson checks Count > 1 before reading index 1.
            if (retVal.Count() < 2)
            {
                retVal.Add(String.Empty);
            }
            return retVal;
        }

        /// <summary>
        /// Scans the whole text and collects every cell written as r, c, v in that order, whatever
        /// its depth. Another property between them, a non-integer or negative r or c, or a missing
        /// v drops that cell. For example, {"r":2,"c":0,"v":"x"} becomes Row 2, Column 0, Value
        /// "x".
        /// </summary>
        public static List<TruePlanningXLDomain.TPTuple> GetTuplesFromString(String data)
        {
            List<TruePlanningXLDomain.TPTuple> tpList = new List<TruePlanningXLDomain.TPTuple>();
            JsonTextReader tr = new JsonTextReader(new StringReader(data));

            while (tr.Read())
            {
                if (tr.TokenType == JsonToken.PropertyName)
                {
                    if (tr.Value.ToString() == JsonTags.JT_Row)
                    {
                        int r = -1;
                        int c = -1;
                        tr.Read();
                        if (tr.TokenType == JsonToken.Integer)
                        {
                            r = Convert.ToInt32(tr.Value);
                        }
                        tr.Read();
                        if (tr.TokenType == JsonToken.PropertyName)
                        {
                            if (tr.Value.ToString() == JsonTags.JT_Column)
                            {
                                tr.Read();
                                if (tr.TokenType == JsonToken.Integer)
                                {
                                    c = Convert.ToInt32(tr.Value);
                                }

                                // The -1 starting values mark a row or column that was not an
                                // integer token; such a cell is skipped before its value is read.
                                if (r >= 0 && c >= 0)
                                {
                                    tr.Read();
                                    if (tr.TokenType == JsonToken.PropertyName)
                                    {
                                        if (tr.Value.ToString() == JsonTags.JT_Value)
                                        {
                                            tr.Read();
                                            TruePlanningXLDomain.TPTuple tpt = new TPTuple();

                                            tpt.Row = r;
                                            tpt.Column = c;
                                            // GetValue reads the token the reader now stands on,
                                            // so this must follow the Read of the value token.
                                            tpt.Value = GetValue(tr);
                                            tpList.Add(tpt);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return tpList;
        }

        /// <summary>
        /// Maps the current token to a CLR value. Integer becomes Int32, and values outside the int
        /// range make Convert throw. Float becomes double. Strings the reader recognizes as dates
        /// arrive as Date tokens and become DateTime. Anything else goes through Convert.ToString;
        /// a structural token such as StartObject has a null Value and so yields an empty string.
        /// </summary>
        public static Object GetValue(JsonTextReader tr)
        {
            Object retVal = null;
            if (tr.TokenType == JsonToken.Null)
            {
                retVal = null;
            }
            else if (tr.TokenType == JsonToken.Integer)
            {
                retVal = Convert.ToInt32(tr.Value);
            }
            else if (tr.TokenType == JsonToken.Float)
            {
                retVal = Convert.ToDouble(tr.Value);
            }
            else if (tr.TokenType == JsonToken.Date)
            {
                retVal = Convert.ToDateTime(tr.Value);
            }
            else if (tr.TokenType == JsonToken.Boolean)
            {
                retVal = Convert.ToBoolean(tr.Value);
            }
            else
            {
                retVal = Convert.ToString(tr.Value);
            }
            return retVal;
        }

        /// <summary>
        /// Writes the envelope, then one {r,c,v} object per tuple in list order under TPData. An
        /// empty list gives "TPData":[]. Each Value must be a type the writer's WriteValue(object)
        /// accepts, or writing throws.
        /// </summary>
        public static string GenJsonForTuples(string cmd, string cmdData, List<TPTuple> tpList)
        {
            StringWriter sw = new StringWriter();
            using (JsonTextWriter writer = new JsonTextWriter(sw))
            {
                writer.WriteStartObject();
                writer.WritePropertyName(JsonTags.JT_Command);
                writer.WriteValue(cmd);

                if (!String.IsNullOrEmpty(cmdData))
                {
                    writer.WritePropertyName(JsonTags.JT_Data);
                    writer.WriteValue(cmdData);
                }

                writer.WritePropertyName(JsonTags.JT_Top);
                writer.WriteStartArray();

                foreach (TruePlanningXLDomain.TPTuple tpt in tpList)
                {
                    writer.WriteStartObject();
                    writer.WritePropertyName(JsonTags.JT_Row);
                    writer.WriteValue(tpt.Row);
                    writer.WritePropertyName(JsonTags.JT_Column);
                    writer.WriteValue(tpt.Column);
                    writer.WritePropertyName(JsonTags.JT_Value);
                    writer.WriteValue(tpt.Value);
                    writer.WriteEndObject();
                }
                writer.WriteEndArray();
                writer.WriteEndObject();
                writer.Flush();
            }
            return (sw.GetStringBuilder().ToString());
        }

        public static string GetJsonForSparseGrid(string cmd, string cmdData, object[,] values, int rowCnt, int excelRowCnt)
        {
            StringWriter sw = new StringWriter();
            using (JsonTextWriter writer = new JsonTextWriter(sw))
            {

                writer.WriteStartObject();
                writer.WritePropertyName(JsonTags.JT_Command);
                writer.WriteValue(cmd);

                if (!String.IsNullOrEmpty(cmdData))
                {
                    writer.WritePropertyName(JsonTags.JT_Data);
                    writer.WriteValue(cmdData);
                }

                writer.WritePropertyName(JsonTags.JT_Top);
                writer.WriteStartArray();

                int maxRow = 0;

                for (int r = 0; r < rowCnt; r++)
                {
                    // CO2I is used only to find the highest row: a non-numeric row counts as 0.
                    // Because maxRow starts at 0, an empty input with excelRowCnt 3 pads rows 1
                    // and 2 but not row 0.
                    int row = CO2I(values[r, 0]);
                    if (row > maxRow)
                    {
                        maxRow = row;
                    }

                    writer.WriteStartObject();
                    writer.WritePropertyName(JsonTags.JT_Row);
                    // Row and column are written as the caller's objects, not the parsed ints. A
                    // double such as 3.0 is therefore written as a float token, which the readers
                    // in this class, accepting only integer tokens for r and c, would drop.
                    writer.WriteValue(values[r, 0]);
                    writer.WritePropertyName(JsonTags.JT_Column);
                    writer.WriteValue(values[r, 1]);
                    writer.WritePropertyName(JsonTags.JT_Value);
                    writer.WriteValue(values[r, 2]);
                    writer.WriteEndObject();
                }

                // Handle the empty rows at the end
                int n = excelRowCnt - (maxRow+1);
                for (int r = 0; r <n; r++)
                {
                    int row = maxRow + r + 1;

                    writer.WriteStartObject();
                    writer.WritePropertyName(JsonTags.JT_Row);
                    writer.WriteValue(row);
                    writer.WritePropertyName(JsonTags.JT_Column);
                    writer.WriteValue(0);
                    writer.WritePropertyName(JsonTags.JT_Value);
                    writer.WriteValue(string.Empty);
                    writer.WriteEndObject();
                }

                writer.WriteEndArray();
                writer.WriteEndObject();
                writer.Flush();
            }
            return (sw.GetStringBuilder().ToString());
        }

        /// <summary>
        /// Turns a vertical list of headers into row 0 of the grid: entry r of the first column
        /// becomes column r. Example: {{"A"},{"B"}} with rowCnt 2 gives (0,0,"A") and (0,1,"B").
        /// </summary>
        public static string GetJsonForHeaders(string cmd, string cmdData, object[,] values, int rowCnt)
        {
            StringWriter sw = new StringWriter();
            using (JsonTextWriter writer = new JsonTextWriter(sw))
            {

                writer.WriteStartObject();
                writer.WritePropertyName(JsonTags.JT_Command);
                writer.WriteValue(cmd);

                if (!String.IsNullOrEmpty(cmdData))
                {
                    writer.WritePropertyName(JsonTags.JT_Data);
                    writer.WriteValue(cmdData);
                }

                writer.WritePropertyName(JsonTags.JT_Top);
                writer.WriteStartArray();

                for (int r = 0; r < rowCnt; r++)
                {
                    writer.WriteStartObject();
                    writer.WritePropertyName(JsonTags.JT_Row);
                    writer.WriteValue(0);
                    writer.WritePropertyName(JsonTags.JT_Column);
                    writer.WriteValue(r);
                    writer.WritePropertyName(JsonTags.JT_Value);
                    writer.WriteValue(values[r, 0]);
                    writer.WriteEndObject();
                }
                writer.WriteEndArray();
                writer.WriteEndObject();
                writer.Flush();
            }
            return (sw.GetStringBuilder().ToString());
        }

        /// <summary>
        /// Writes every header across row 0, as GetJsonForHeaders does, with the count taken from
        /// the headers array itself. It then writes the data cells one row lower to make room.
        /// Unlike GetJsonForSparseGrid, it adds no blank padding rows.
        /// </summary>
        public static string GetJsonForSparseGridWithHeaders(string cmd, string cmdData, object[,] values, int rowCnt, int excelRowCnt, object[,]headers)
        {
            StringWriter sw = new StringWriter();
            using (JsonTextWriter writer = new JsonTextWriter(sw))
            {
                writer.WriteStartObject();
                writer.WritePropertyName(JsonTags.JT_Command);
                writer.WriteValue(cmd);
                if (!String.IsNullOrEmpty(cmdData))
                {
                    writer.WritePropertyName(JsonTags.JT_Data);
                    writer.WriteValue(cmdData);
                }

                writer.WritePropertyName(JsonTags.JT_Top);
                writer.WriteStartArray();

                int outerHeaderCount = headers.GetLength(0);
                for (int row = 0; row < outerHeaderCount; row++)
                {
                    writer.WriteStartObject();
                    writer.WritePropertyName(JsonTags.JT_Row);
                    writer.WriteValue(0);
                    writer.WritePropertyName(JsonTags.JT_Column);
                    writer.WriteValue(row);
                    writer.WritePropertyName(JsonTags.JT_Value);
                    writer.WriteValue(headers[row, 0]);
                    writer.WriteEndObject();
                }

                int maxRow = 0;
                for (int r = 0; r < rowCnt; r++)
                {
                    int row = CO2I(values[r, 0]);
                    if (row > maxRow)
                    {
                        maxRow = row;
                    }
                }

                for (int r = 0; r < rowCnt; r++)
                {
                    // The +1 shift puts a cell given as row 0 in row 1, beneath the headers.
                    // Because the row goes through CO2I, it is always written as an int, and a
                    // non-numeric row lands in row 1.
                    int row = CO2I(values[r, 0]) + 1;

                    writer.WriteStartObject();
                    writer.WritePropertyName(JsonTags.JT_Row);
                    writer.WriteValue(row);

                    writer.WritePropertyName(JsonTags.JT_Column);
                    writer.WriteValue(values[r, 1]);
                    writer.WritePropertyName(JsonTags.JT_Value);
                    writer.WriteValue(values[r, 2]);
                    writer.WriteEndObject();
                }

                writer.WriteEndArray();
                writer.WriteEndObject();
                writer.Flush();
            }
            return (sw.GetStringBuilder().ToString());
        }



        /// <summary>
        /// Returns the data text only when the command is exactly "Error". Example:
        /// {"command":"Error","data":"boom"} gives "boom", while {"command":"Success"} gives an
        /// empty string.
        /// </summary>
        public static String GetErrorFromJson(String data)
        {
            String retVal = String.Empty;
            var cmdLi = ProcessForCmdAndCmdData(data);
            if (cmdLi.Count() > 1)
            {
                if(cmdLi[0] == Constants.CmdError )
                {
                    retVal = cmdLi[1];
                }
            }

            return retVal;
        }

        /// <summary>
        /// Fills a rowCnt×3 array with r, c and the raw token value, which does not go through
        /// GetValue, so integers stay Int64 as the reader reports them. rowCnt must be at least the
        /// number of complete cells, or indexing throws. GetTupleCntFromJson gives such an upper
        /// bound, and any slots left over stay null.
        /// </summary>
        public static object[,] GetGridFromJson(String data, int rowCnt)
        {
            JsonTextReader tr = new JsonTextReader(new StringReader(data));
            object[,] retVal = new object[rowCnt, 3];

            int n = 0;
            while (tr.Read())
            {
                if (tr.TokenType == JsonToken.PropertyName)
                {
                    if (tr.Value.ToString() == JsonTags.JT_Row)
                    {
                        int r = -1;
                        int c = -1;
                        tr.Read();
                        if (tr.TokenType == JsonToken.Integer)
                        {
                            r = Convert.ToInt32(tr.Value);
                        }
                        tr.Read();
                        if (tr.TokenType == JsonToken.PropertyName)
                        {
                            if (tr.Value.ToString() == JsonTags.JT_Column)
                            {
                                tr.Read();
                                if (tr.TokenType == JsonToken.Integer)
                                {
                                    c = Convert.ToInt32(tr.Value);
                                }

                                if (r >= 0 && c >= 0)
                                {
                                    tr.Read();
                                    if (tr.TokenType == JsonToken.PropertyName)
                                    {
                                        if (tr.Value.ToString() == JsonTags.JT_Value)
                                        {
                                            tr.Read();
                                            retVal[n, 0] = r;
                                            retVal[n, 1] = c;
                                            retVal[n, 2] = tr.Value;
                                            n++;
                                        }
                                    }
                                }
                            }

                        }
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Counts every property named "r" at any depth, including cells that GetGridFromJson will
        /// later drop, so the result can exceed the number of cells actually filled.
        /// </summary>
        public static int GetTupleCntFromJson(String data)
        {
            int retVal = 0;
            JsonTextReader tr = new JsonTextReader(new StringReader(data));
            while (tr.Read())
            {
                if (tr.TokenType == JsonToken.PropertyName)
                {
                    if (tr.Value.ToString() == JsonTags.JT_Row)
                    {
                        retVal++;
                    }
                }
            }

            return retVal;
        }

        public static string SerializeObjectCollection(object inList)
        {
            // Serializes the whole object graph on one line with no indentation.
            string json = JsonConvert.SerializeObject(inList, Newtonsoft.Json.Formatting.None);
            return json;
        }

        public static List<InputDef> DeserializeInputDefs(String data)
        {
            // Malformed text makes JsonConvert throw, and the literal text null yields a null list
            // rather than an empty one; the same holds for the three deserializers below.
            return JsonConvert.DeserializeObject<List<InputDef>>(data);

        }

        public static List<MetricDef> DeserializeMetricDefs(String data)
        {
            return JsonConvert.DeserializeObject<List<MetricDef>>(data);

        }

        public static List<SelectionFilter> DeserializeSelectionFilter(String data)
        {
            return JsonConvert.DeserializeObject<List<SelectionFilter>>(data);

        }

        public static List<TPTemporalInput> DeserializeTPTemporalInputs(String data)
        {
            return JsonConvert.DeserializeObject<List<TPTemporalInput>>(data);
        }

        /// <summary>
        /// Null or unparseable input gives 0. Parsing goes through ToString and the current
        /// culture, so whether "1,5" or "1.5" parses depends on the machine's settings.
        /// </summary>
        public static double CO2D(Object obj)
        {
            double retVal = 0;
            if (obj == null)
            {
                return retVal;
            }

            if (!double.TryParse(obj.ToString(), out retVal))
            {
                retVal = 0;
            }
            return retVal;
        }

        /// <summary>
        /// Null or unparseable input gives 0, and "3.7" fails int parsing and also gives 0 rather
        /// than 3. A boxed double 3.0, whose text is "3", parses to 3.
        /// </summary>
        public static int CO2I(Object obj)
        {
            int retVal = 0;
            if (obj == null)
            {
                return retVal;
            }

            if (!int.TryParse(obj.ToString(), out retVal))
            {
                retVal = 0;
            }
            return retVal;
        }

        /// <summary>
        /// Returns a list whose first entry is a generated name
        /// "{seconds}_{milliseconds}_{guid}.csv", followed by one CSV line for each row from 0 to
        /// the highest row. A payload with no cells returns only the name. The seconds come from
        /// UTC since the Unix epoch, while the middle part is just the 0–999 millisecond field of
        /// local time.
        /// </summary>
        public static List<String> GetCSVDataFromJson(String data)
        {
            List<String> retVal = new List<string>();
            String id = Guid.NewGuid().ToString();
            TimeSpan t = DateTime.UtcNow - new DateTime(1970, 1, 1);
            int secondsSinceEpoch = (int)t.TotalSeconds;
            string millisecondsSinceEpoch = DateTime.Now.Millisecond.ToString();
            id = string.Format("{0}_{1}_{2}.csv", secondsSinceEpoch, millisecondsSinceEpoch, id);
            retVal.Add(id);

            int tupleCnt = GetTupleCntFromJson(data);
            if(tupleCnt == 0)
            {
                return retVal;
            }

            // Unfilled slots of the grid are null; Convert.ToInt32(null) gives 0, so they count as
            // position (0,0) when sizing and are then skipped by the empty-value check.
            object[,] grid = GetGridFromJson(data, tupleCnt);

            int maxRow = 0;
            int maxCol = 0;
            for (int r = 0; r < tupleCnt; r++)
            {
                if (Convert.ToInt32(grid[r, 0]) > maxRow)
                {
                    maxRow = Convert.ToInt32(grid[r, 0]);
                }
                if (Convert.ToInt32(grid[r, 1]) > maxCol)
                {
                    maxCol = Convert.ToInt32(grid[r, 1]);
                }
            }
            // The sizes are the largest index plus one. Example: cells at (2,1) and (0,3) give 3
            // rows by 4 columns.
            maxRow++;
            maxCol++;

            var values = new object[maxRow, maxCol];
            for (int r = 0; r < tupleCnt; r++)
            {
                // Null or empty values are skipped and leave the slot null, so it prints as an
                // empty field. A later cell at the same position overwrites an earlier one.
                if (grid[r, 2] != null && !String.IsNullOrEmpty(grid[r, 2].ToString()))
                {
                    int rr = Convert.ToInt32(grid[r, 0]);
                    int cc = Convert.ToInt32(grid[r, 1]);
                    values[rr, cc] = grid[r, 2];
                }
            }

                for (int row = 0; row < maxRow; row++)
            {
                StringBuilder rowSb = new StringBuilder();
                for (int col = 0; col < maxCol; col++)
                {
                    if(rowSb.Length > 0)
                    {
                        rowSb.Append(",");
                    }

                    // Every field is quoted, an empty one as "", and embedded quotes are doubled
                    // as CSV requires, so He said "hi" becomes "He said ""hi""". Non-string values
                    // are written with their culture-dependent ToString text. A row with no cells
                    // still gets one empty field per column, and lines carry no terminator.
                    if (values[row, col] == null || string.IsNullOrEmpty(values[row, col].ToString()))
                    {
                        rowSb.Append("\"\"");
                    }
                    else
                    {
                        rowSb.Append("\"" + values[row, col].ToString().Replace("\"", "\"\"") + "\"");
                    }
                }
                retVal.Add(rowSb.ToString());
            }

            return retVal;
        }
    }
}
