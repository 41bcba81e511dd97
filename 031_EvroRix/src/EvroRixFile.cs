/*
 * Manages a working folder on disk, moves tabular data between DataTables and CSV or Excel files,
 * and packs that folder into a zip archive or unpacks it from one. The folder path set through
 * KBFolderPath is the shared state. CreateKBFolder wipes and recreates the folder, ZipKBFile
 * archives its contents, UnZipKBFile deletes it and extracts into it, and the CSV and Excel
 * readers return null while the path is empty. CSV output escapes text through the nested Csv
 * helper and writes numbers and dates in the invariant culture. CSV input goes through the nested
 * CsvReader, which rebuilds records that span lines, and each column's type comes from its parsed
 * header. Excel output and input go through SpreadsheetGear.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text.RegularExpressions;
using SpreadsheetGear;

namespace EvroRix
{
    public class EvroRixFile
    {
        /// <summary>
        /// Plain accessor for m_evroRixFolderPath with no check on set. While the path is empty,
        /// CreateKBFolder throws, both readers return null and DeleteTempFolder does nothing.
        /// </summary>
        public string KBFolderPath
        {
            get { return m_evroRixFolderPath; }
            set { m_evroRixFolderPath = value; }
        }

        public void CreateKBFolder()
        {
            if (String.IsNullOrEmpty(m_evroRixFolderPath))
            {
                throw new Exception("EvroRix folder path is empty!!!");
            }

            // Deleting recursively before creating means any earlier contents are discarded, so
            // the folder always starts empty.
            if (System.IO.Directory.Exists(m_evroRixFolderPath))
            {
                System.IO.Directory.Delete(m_evroRixFolderPath, true);
            }
            System.IO.Directory.CreateDirectory(m_evroRixFolderPath);
        }

        /// <summary>
        /// Writes one header line, then one line per row. Supported column types are string, Guid,
        /// double, long, int and DateTime. Any other type throws partway through, after the header
        /// and earlier rows have already been written.
        /// </summary>
        public void DataTableToCSVFile(DataTable dt, string csvFileName)
        {
            // A null table returns before the StreamWriter is opened, so no file is created.
            if (dt == null) { return; }

            using (StreamWriter sw = new StreamWriter(csvFileName))
            {
                List<string> headerCollection = new List<string>();
                foreach(DataColumn col in dt.Columns)
                {
                    string newColName = ApplicationSpace.Workspace.GetAdjustedColumnNameWithUNCInfo(col.ColumnName, true);
                    headerCollection.Add(Csv.Escape(newColName));
                }
                string header = String.Join(",", headerCollection.ToArray());
                sw.WriteLine(header);
                foreach (DataRow dr in dt.Rows)
                {
                    List<string> rowColllection = new List<string>();
                    foreach (DataColumn col in dt.Columns)
                    {
                        if (col.DataType == typeof(String))
                        {
                            // DBNull in a string column becomes an empty field, because
                            // DBNull.ToString returns an empty string. Guids are not escaped
                            // because their text holds only hex digits and hyphens, never a comma,
                            // quote or newline.
                            rowColllection.Add(Csv.Escape(dr[col].ToString()));
                        }
                        else if (col.DataType == typeof(Guid))
                        {
                            rowColllection.Add(dr[col].ToString());
                        }
                        else if (col.DataType == typeof(double))
                        {
                            // A null number becomes an empty field, and CSVFileToDataTable leaves
                            // empty fields unset, which restores DBNull.
                            if (dr[col] == DBNull.Value)
                            {
                                rowColllection.Add("");
                            }
                            else
                            {
                                string valueString;
                                double value = (double)dr[col];
                                // The invariant culture always uses '.' as the decimal separator,
                                // so 1234.5 is written as "1234.5" and never as "1234,5", which
                                // would split into two fields.
                                valueString = value.ToString(CultureInfo.InvariantCulture);
                                rowColllection.Add(valueString);
                            }
                        }
                        else if (col.DataType == typeof(long))
                        {
                            if (dr[col] == DBNull.Value)
                            {
                                rowColllection.Add("");
                            }
                            else
                            {
                                string valueString;
                                long value = (long)dr[col];
                                valueString = value.ToString(CultureInfo.InvariantCulture);
                                rowColllection.Add(valueString);
                            }
                        }
                        else if (col.DataType == typeof(int))
                        {
                            if (dr[col] == DBNull.Value)
                            {
                                rowColllection.Add("");
                            }
                            else
                            {
                                string valueString;
                                int value = (int)dr[col];
                                valueString = value.ToString(CultureInfo.InvariantCulture);
                                rowColllection.Add(valueString);
                            }
                        }
                        else if (col.DataType == typeof(DateTime))
                        {
                            if (dr[col] == DBNull.Value)
                            {
                                rowColllection.Add("");
                            }
                            else
                            {
                                DateTime value = (DateTime)dr[col];
                                // With the invariant culture, the "d" pattern writes
                                // month/day/year and drops the time of day. CSVFileToDataTable
                                // parses it back with the same culture.
                                string dateString = value.ToString("d", CultureInfo.InvariantCulture);
                                rowColllection.Add(dateString);
                            }
                        }
                        else
                        {
                            throw new Exception("Invalid data type to export");
                        }
                    }
                    string row = String.Join(",", rowColllection.ToArray());
                    sw.WriteLine(row);
                }
            }
        }

        /// <summary>
        /// Turns a CSV stream into a sequence of string arrays, one array per logical record. The
        /// reader owns the stream passed in and closes it.
        /// </summary>
        public sealed class CsvReader : IDisposable
        {
            /*
             * Regular expression to split a string, but only if the commas 
             * are not inside an even number of quotes, and the quote character
             * can be escaped by doubling it.
             */
            static Regex rexCsvSplitter = new Regex(",(?=(?:[^\"]*\"[^\"]*\")*(?![^\"]*\"))");
            // Regular expression, should match a line that contains an odd number of quote characters.
            static Regex rexRunOnLine = new Regex("^[^\"]*(?:\"[^\"]*\"[^\"]*)*\"[^\"]*$");

            /// <summary>
            /// Constructor with file name.
            /// </summary>
            /// <param name="fileName">The file name to read from.</param>
            public CsvReader(string fileName) : this(new FileStream(fileName, FileMode.Open, FileAccess.Read)) { }

            /// <summary>
            /// Constructor over an existing stream.
            /// </summary>
            /// <param name="stream">The stream.</param>
            public CsvReader(Stream stream)
            {
                __reader = new StreamReader(stream);
            }

            /// <summary>
            /// Counts logical records, not physical lines, and is reset each time RowEnumerator is
            /// started.
            /// </summary>
            long __rowno = 0;
            TextReader __reader = null;

            /// <summary>
            /// Gets an ienumerable and easily readable sequence of 
            /// string arrays, each representing a line of the 
            /// csv file that was read in. This is the easiest
            /// method of getting data out of the CSV file once it's
            /// been opened.
            /// </summary>
            public IEnumerable RowEnumerator
            {
                // This is an iterator, so nothing is read until the sequence is enumerated. The
                // reader is closed after the last line, so the sequence can be walked only once.
                get
                {
                    if (__reader == null)
                        throw new ApplicationException("I can't start reading without CSV input.");

                    __rowno = 0;

                    string sLine;
                    string sNextLine;

                    while ((sLine = __reader.ReadLine()) != null)
                    {
                        // An odd number of quotes means a quoted field continues on the next line.
                        // Lines are joined with "\n" until the quote count is even or input ends.
                        // For example, a,"x followed by y",b becomes a,"x\ny",b, which has two
                        // quotes and stops the loop.
                        while (rexRunOnLine.IsMatch(sLine))
                        {
                            if ((sNextLine = __reader.ReadLine()) != null)
                                sLine += "\n" + sNextLine;
                            else
                                break;
                        }

                        __rowno++;
                        // Splits only on commas followed by an even number of quotes up to the end
                        // of the line. For example, a,"b,c",d gives a, "b,c" and d, and Unescape
                        // then strips the quotes from the middle value to give b,c.
                        string[] values = rexCsvSplitter.Split(sLine);

                        for (int i = 0; i < values.Length; i++)
                            values[i] = Csv.Unescape(values[i]);

                        yield return values;
                    }
                    __reader.Close();
                }
            }

            /// <summary>
            /// Read-only mirror of the number of rows read from the CSV file
            /// so far.
            /// </summary>
            public long RowIndex
            {
                get
                {
                    return __rowno;
                }
            }

            #region IDisposable Members

            /// <summary>
            /// Class is disposable to finalize (close) the file nicely ever.
            /// </summary>
            public void Dispose()
            {
                if (__reader != null)
                    __reader.Dispose();
            }

            #endregion
        }

        /// <summary>
        /// Escape and Unescape are inverses for the field text this file writes.
        /// </summary>
        public static class Csv
        {
            const string QUOTE = "\"";
            const string ESCAPED_QUOTE = "\"\"";
            static char[] CHARACTERS_THAT_MUST_BE_QUOTED = { ',', '"', '\n' };

            public static string Escape(string s)
            {
                // Quotes are doubled before the field is wrapped. For example, a"b becomes a""b
                // and then "a""b"; Unescape strips the outer quotes and turns a""b back into a"b.
                if (s.Contains(QUOTE))
                    s = s.Replace(QUOTE, ESCAPED_QUOTE);

                // Any text that had a quote is always wrapped, since the doubled quotes are still
                // present at this point.
                if (s.IndexOfAny(CHARACTERS_THAT_MUST_BE_QUOTED) > -1)
                    s = QUOTE + s + QUOTE;

                return s;
            }

            public static string Unescape(string s)
            {
                // Only a field quoted at both ends is unwrapped; other text is returned unchanged,
                // including any doubled quotes inside it.
                if (s.StartsWith(QUOTE) && s.EndsWith(QUOTE))
                {
                    s = s.Substring(1, s.Length - 2);

                    if (s.Contains(ESCAPED_QUOTE))
                        s = s.Replace(ESCAPED_QUOTE, QUOTE);
                }
                return s;
            }
        }

        /// <summary>
        /// Rebuilds a DataTable from a file written by DataTableToCSVFile. The first record defines
        /// the columns and each later record becomes a row. Returns null when the folder path or
        /// file name is empty, or when the file does not exist.
        /// </summary>
        public DataTable CSVFileToDataTable(string csvFileName)
        {
            if (String.IsNullOrEmpty(m_evroRixFolderPath) || String.IsNullOrEmpty(csvFileName)) { return null; }
            if(!File.Exists(csvFileName)) { return null; }

            DataTable dt = new DataTable();
            string[] lines = System.IO.File.ReadAllLines(csvFileName);
            using (var reader = new CsvReader(csvFileName))
            {
                int i = 0;
                foreach (string[] row in reader.RowEnumerator)
                {
                    // The first record is the header. Each header cell is parsed into a
                    // ColumnInfo, which decides the column's type.
                    if (i == 0)
                    {
                        foreach (string col in row)
                        {
                            ColumnInfo colInfo = ApplicationSpace.ParseColumnHeaderEngine.ParseColumnHeader(col);
                            Type t = null;
                            // A header carrying a value-type short name is typed through the
                            // workspace dictionaries. A short name missing from
                            // ShortNameToValueTypeDict adds no column at all.
                            if (colInfo.UnitConversion.ValueTypeShortName != "")
                            {
                                if (ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict.ContainsKey(colInfo.UnitConversion.ValueTypeShortName))
                                {
                                    int valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict[colInfo.UnitConversion.ValueTypeShortName];
                                    t = ApplicationSpace.Workspace.DataTypes.ValueTypeToDataTypeDict[valueType];
                                    // Typed columns keep the full header text as their name, while
                                    // the other two branches use the parsed colInfo.Name.
                                    dt.Columns.Add(col, t);
                                }
                            }
                            else if (colInfo.Name == "Id")
                            {
                                // "Id" is typed Guid so that it matches the unescaped Guid text
                                // the writer produces.
                                dt.Columns.Add(colInfo.Name, typeof(Guid));
                            }
                            else
                            {
                                dt.Columns.Add(colInfo.Name, typeof(string));
                            }

                        }
                    }
                    else
                    {
                        // Values are placed by position j. An empty value leaves the field unset,
                        // so it stays DBNull.
                        DataRow dr = dt.NewRow();
                        int j = 0;
                        foreach (string value in row)
                        {
                            DataColumn col = dt.Columns[j];
                            if (value.Length > 0)
                            {
                                if (col.DataType == typeof(string))
                                {
                                    dr[j] = value;
                                }
                                else if (col.DataType == typeof(Guid))
                                {
                                    Guid gValue = new Guid(value);
                                    dr[j] = gValue;
                                }
                                else if (col.DataType == typeof(double))
                                {
                                    // Parses with the invariant culture, mirroring the writer, so
                                    // "1234.5" reads back as 1234.5 whatever the machine's locale.
                                    double dValue = double.Parse(value, CultureInfo.InvariantCulture);
                                    dr[j] = dValue;
                                }
                                else if (col.DataType == typeof(long))
                                {
                                    long lValue = long.Parse(value, CultureInfo.InvariantCulture);
                                    dr[j] = lValue;
                                }
                                else if (col.DataType == typeof(int))
                                {
                                    int iValue = int.Parse(value, CultureInfo.InvariantCulture);
                                    dr[j] = iValue;
                                }
                                else if (col.DataType == typeof(DateTime))
                                {
                                    // Reads the invariant month/day/year text written by
                                    // DataTableToCSVFile; the time of day comes back as midnight.
                                    DateTime dtParse = DateTime.Parse(value, CultureInfo.InvariantCulture);
                                    dr[j] = dtParse;
                                }
                                else {
                                    throw new Exception("Invalid data type to import");
                                }
                            }
                            j++;
                        }
                        dt.Rows.Add(dr);
                    }
                    i++;
                }
            }

            return dt;
        }

        /// <summary>
        /// Exports a table to an Excel 97-2003 workbook. A null table writes nothing.
        /// </summary>
        public void DataTableToExcelFile(DataTable dt, string excelFileName)
        {
            if(dt == null) { return; }

            // Clone copies only the schema. The Id column's type is changed while the copy has no
            // rows, because a column's DataType cannot be changed once it holds data. ImportRow
            // then converts each Guid to its string form.
            DataTable dt2 = dt.Clone();
            if (dt2.Columns.Contains("Id"))
            {
                dt2.Columns["Id"].DataType = typeof(string);
            }
            foreach (DataRow dr in dt.Rows)
            {
                dt2.ImportRow(dr);
            }
            // Copied columns still carry the source names at this point, so each one is looked up
            // by its original name and then renamed.
            foreach (DataColumn col in dt.Columns)
            {
                string newColName = ApplicationSpace.Workspace.GetAdjustedColumnNameWithUNCInfo(col.ColumnName, true);
                dt2.Columns[col.ColumnName].ColumnName = newColName;
            }

            // The copy is written into Sheet1 starting at A1 of a new workbook, which is saved in
            // the Excel8 format and then closed.
            IWorkbook book = Factory.GetWorkbook();
            book.Worksheets["Sheet1"].Cells["A1"].CopyFromDataTable(dt2, SpreadsheetGear.Data.SetDataFlags.None);
            book.SaveAs(excelFileName, SpreadsheetGear.FileFormat.Excel8);
            book.Close();
        }

        /// <summary>
        /// Reads the used range of the active worksheet as text, using the current culture. Returns
        /// null when the folder path or file name is empty, when the file is missing, or when the
        /// data set does not hold exactly one table.
        /// </summary>
        public DataTable ExcelFileToDataTable(string excelFileName)
        {
            if (String.IsNullOrEmpty(m_evroRixFolderPath) || String.IsNullOrEmpty(excelFileName))
            { return null;}
            if(!File.Exists(excelFileName)) { return null; }

            IWorkbook workbook = Factory.GetWorkbook(excelFileName, System.Globalization.CultureInfo.CurrentCulture);
            DataSet ds = workbook.ActiveWorksheet.UsedRange.GetDataSet(
                SpreadsheetGear.Data.GetDataFlags.AllText);
            // The workbook is closed once the DataSet has been built; the data set is used after
            // this and passed to GetAdjustedDataTable.
            workbook.Close();

            if(ds == null || ds.Tables.Count != 1) { return null; }
            return GlobalDefinitions.GetAdjustedDataTable(ds.Tables[0]);
        }

        /// <summary>
        /// Removes the working folder and everything in it. Does nothing if the path is empty or
        /// the folder does not exist.
        /// </summary>
        public void DeleteTempFolder()
        {
            if(!String.IsNullOrEmpty(m_evroRixFolderPath) && System.IO.Directory.Exists(m_evroRixFolderPath))
            {
                System.IO.Directory.Delete(m_evroRixFolderPath, true);
            }    
        }

        /// <summary>
        /// Archives the folder's contents with entry paths relative to the folder itself, because
        /// includeBaseDirectory is false. If the folder is missing, no zip is written.
        /// </summary>
        public void ZipKBFile(string zipFileName)
        {
            if (System.IO.Directory.Exists(m_evroRixFolderPath))
            {
                // CreateFromDirectory throws if the destination file already exists, so any
                // earlier archive is removed first.
                if (System.IO.File.Exists(zipFileName))
                {
                    System.IO.File.Delete(zipFileName);
                }
                System.IO.Compression.ZipFile.CreateFromDirectory(m_evroRixFolderPath, zipFileName, CompressionLevel.Fastest, false);
            }
        }

        /// <summary>
        /// Replaces the working folder with the contents of the archive. Deleting first keeps
        /// extraction from running into files already in the folder. If the zip does not exist, the
        /// folder stays deleted.
        /// </summary>
        public void UnZipKBFile(string zipFilePath)
        {
            DeleteTempFolder();
            if(!System.IO.File.Exists(zipFilePath)) { return; }
            System.IO.Compression.ZipFile.ExtractToDirectory(zipFilePath, m_evroRixFolderPath);    
        }

        /// <summary>
        /// Starts empty, so the folder-dependent methods refuse to work until KBFolderPath is set.
        /// </summary>
        private string m_evroRixFolderPath = "";
    }
}
