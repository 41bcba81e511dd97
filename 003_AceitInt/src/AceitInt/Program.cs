/*
 * Runs a console bridge between an estimate file opened through the engine's Session API and a
 * mapping source, choosing its mode from the argument count and, with one argument, from the
 * launch type the XML handler reports. GetAceitWBS reads every estimate row with a non-empty ID
 * and hands the rows to the XML handler as zero-cost WBS rows. ProcessFromLaunchPad reads the rows
 * the same way and passes them through the Excel handler's table format to get mapping elements.
 * Both write modes mark parents by comparing each element's dotted ID with the next one, and widen
 * the estimate's year range to the first element's fiscal years. They then write totals and
 * per-year costs into the rows whose name and ID match a leaf element. FillAceitFileFromTPMap gets
 * its elements from the XML handler's WBS results, which FillAceitElementsFromXmlData parses from
 * positional fields and from year series delimited by ';' and '~!~'.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using WeldeMex.Aceit.Util;
using Excel = Microsoft.Office.Interop.Excel;
using LaunchPadUtility;
using System.Text.RegularExpressions;
using AceitElement = LaunchPadUtility.WBSElement;
using Convert = System.Convert;
namespace AceitInt
{
    class Program
    {
        static void Main(string[] args)
        {
            // Registers the engine assembly with the side-by-side loader, naming a 32-bit and a
            // 64-bit file, before any method here creates a Session.
            SxSLoader.Attach(
              false,
              new SxSLoader.SxSAssembly(
                "Aceit.AceEngine",
                "Aceit.AceEngine.32.dll",
                "Aceit.AceEngine.64.dll"
              )
            );

            // Two arguments are an estimate file to read and map, plus the path the updated
            // estimate is saved to. One argument is a map file whose launch type decides between
            // writing costs into the target estimate and exporting its WBS.
            if (args.Length == 2)
            {
                string mapFile = args[0];
                string saveFile = args[1];
                ProcessFromLaunchPad(mapFile, saveFile);
            }
            else if (args.Length == 1)
            {
                string tpMapFile = args[0];
                string executionDirectory = AppDomain.CurrentDomain.BaseDirectory;
                var xmlHandler = LaunchPadUtility.GenXmlHandlerFactory.GetXmlHandler(tpMapFile);
                string launchType = xmlHandler.GetLaunchType(tpMapFile, executionDirectory);
                // Only the exact string "ExternalProductSave" selects the write path; any other
                // launch type exports the WBS.
                if(launchType == "ExternalProductSave")
                {
                    FillAceitFileFromTPMap(tpMapFile);
                }
                else
                {
                    GetAceitWBS(tpMapFile);
                }
            }
            else
            {
                Console.WriteLine("Please provide one or two arguments");
            }
        }

        /// <summary>
        /// Reads the estimate's rows and sends them through the Excel handler's header-plus-rows
        /// table to get mapping elements. It then reopens the same file in a new session, writes
        /// costs into matching leaf rows and saves the result to saveFile.
        /// </summary>
        static void ProcessFromLaunchPad(string mapFile, string saveFile)
        {
            WeldeMex.Aceit.AceEngine.Session session = new WeldeMex.Aceit.AceEngine.Session();
            WeldeMex.Aceit.AceEngine.AceError.Code code = session.Open(mapFile);
            // A failed open is only printed, and execution continues with whatever rows the
            // session exposes.
            if(code != WeldeMex.Aceit.AceEngine.AceError.Code.NoError)
            {
                Console.WriteLine(code.ToString());
            }
            List<AceitElement> mappedElements = new List<AceitElement>();
            // order counts every estimate row, including rows skipped for an empty ID, so it
            // records each row's position in the whole estimate: if row 2 has no ID, the kept rows
            // get orders 1 and 3.
            int order = 1;
            foreach (var row in session.Estimate)
            {
                AceitElement el = new AceitElement();
                el.Name = row.GetAttribute((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.Name);
                el.Id = row.GetAttribute((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.ID);
                el.UniqueId = Guid.NewGuid();
                var strIndent = row.GetAttribute((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.TrueIndent);
                int indent = 0;
                // A missing or non-numeric indent falls back to 0.
                if (!int.TryParse(strIndent, out indent))
                {
                    indent = 0;
                }
                el.Indent = indent;
                el.Order = order;
                if(el.Id != string.Empty)
                {
                    mappedElements.Add(el);
                }
                order++;
            }
            // The first session is closed before the data is mapped, and the write pass opens a
            // new Session on the same file.
            session.Close(true);

            ExcelHandler excelHandler = new ExcelHandler();
            List<List<string>> aceitFormattedData = new List<List<string>>();
            // The table starts with the header row and an empty row, followed by one GetQdvData
            // row per element; GetMappingData parses this layout back into elements.
            aceitFormattedData.Add(ExcelHandler.GetHeaders());
            aceitFormattedData.Add(ExcelHandler.GetEmptyRow());
            foreach (var mapElement in mappedElements)
            {
                aceitFormattedData.Add(mapElement.GetQdvData());
            }

            List<AceitElement> elementsFromExcel = excelHandler.GetMappingData(aceitFormattedData);
            // Parent flags must be set before the write loop, which only fills rows of non-parent
            // elements.
            AssignParentness(ref elementsFromExcel);

            session = new WeldeMex.Aceit.AceEngine.Session();
            code = session.Open(mapFile);
            // Checked after the second Open; an empty mapping throws before any attribute of the
            // estimate is changed.
            if (elementsFromExcel.Count < 1)
            {
                throw new Exception("No Mapping data found to put into ACEIT");
            }

            var firstYear = 0;
            var lastYear = 0;
            // The year range comes from the first element alone. Names like "FY2020" and "FY2025"
            // give 2020 and 2025, and these can only widen the estimate's FirstYear and LastYear,
            // never narrow them. A name that is not "FY" followed by digits makes Convert.ToInt32
            // throw.
            if(elementsFromExcel[0].FYNames != null && elementsFromExcel[0].FYNames.Count >= 1)
            {
                firstYear = Convert.ToInt32(elementsFromExcel[0].FYNames[0].ToString().Replace("FY", ""));
                lastYear = Convert.ToInt32(elementsFromExcel[0].FYNames[elementsFromExcel[0].FYNames.Count - 1].ToString().Replace("FY", ""));
                if (firstYear < session.Estimate.Properties.FirstYear)
                {
                    session.Estimate.Properties.FirstYear = firstYear;
                }
                if (lastYear > session.Estimate.Properties.LastYear)
                {
                    session.Estimate.Properties.LastYear = lastYear;
                }
            }
            order = 1;
            foreach (var row in session.Estimate)
            {
                string name = row.GetAttribute((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.Name);
                name = name.Trim();
                string id = row.GetAttribute((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.ID);
                // Every element is tested against every row. A match needs the element's name to
                // equal the row name with surrounding spaces trimmed, and its ID to equal the row
                // ID exactly.
                foreach (var element in elementsFromExcel)
                {                    
                    if(element.Name == name && element.Id == id)
                    {
                        int index = 0;
                        int column = -1;

                        // Parent rows are left as they are. Only leaves get a phasing method of
                        // "BY", the total in the equation column, the first year as fiscal year,
                        // units of "$" and one cost per fiscal year.
                        if (!element.IsParent)
                        {                            
                            column = session.Estimate.Columns.GetColumnID("Phasing Method");
                            row.SetAttribute(column, "BY");
                            column = session.Estimate.Columns.GetColumnID("Equation / Throughput");
                            row.SetAttribute(column, element.TotalCost.ToString());
                            column = session.Estimate.Columns.GetColumnID("Fiscal Year");
                            row.SetAttribute(column, firstYear.ToString());
                            column = session.Estimate.Columns.GetColumnID("Units");
                            row.SetAttribute(column, "$");
                            foreach (string fyName in element.FYNames)
                            {
                                // Element year names have no space and estimate columns do, so
                                // "FY2020" becomes "FY 2020".
                                string replacedName = fyName.Replace("FY", "FY ");
                                column = session.Estimate.Columns.GetColumnID(replacedName);
                                // A column ID below 1 is treated as not found. The column is then
                                // added as a cost column with a fresh GUID string as its second
                                // argument, and looked up again by name to get its ID.
                                if (column < 1)
                                {
                                    if(session.Estimate.Columns.Add(replacedName, Guid.NewGuid().ToString(), WeldeMex.Aceit.AceEngine.Column.Content.Cost) == null)
                                    {
                                        throw new Exception($"New column: {replacedName} not created");
                                    }
                                    
                                    column = session.Estimate.Columns.GetColumnID(replacedName);
                                }
                                // index walks FYNames and FYTotalCost together, so both lists must
                                // be the same length and in the same order.
                                row.SetAttribute(column, element.FYTotalCost[index].ToString());
                                index++;
                            }                                                                                    
                        }                                                                        
                    }
                }
            }
            session.SaveAs(saveFile);
        }

        /// <summary>
        /// Marks an element as parent when the next element's ID has more dot-separated parts:
        /// "1.2" followed by "1.2.1" gives 2 &lt; 3. The list must be in outline order, the last
        /// element is never marked, and no flag is ever set back to false.
        /// </summary>
        static void AssignParentness(ref List<AceitElement> data)
        {
            for (int i = 0; i < data.Count; i++)
            {
                if(i != data.Count - 1)
                {
                    var splitOn = data[i].Id.Split('.');
                    var nextSplitOn = data[i + 1].Id.Split('.');
                    if (splitOn.Length < nextSplitOn.Length)
                    {
                        data[i].IsParent = true;
                    }
                }
            }
        }

        /// <summary>
        /// Builds elements from the map file's WBS results and opens the target estimate named in
        /// the map. It writes costs into the matching leaf rows, then saves over the same file and
        /// closes the session.
        /// </summary>
        static void FillAceitFileFromTPMap(string tpMapFile)
        {
            string executionDirectory = AppDomain.CurrentDomain.BaseDirectory;
            var xmlHandler = LaunchPadUtility.GenXmlHandlerFactory.GetXmlHandler(tpMapFile);
            var data = xmlHandler.GetWBSResultsFromMapFile(tpMapFile, executionDirectory);
            SortedDictionary<int, AceitElement> mappedElements = FillAceitElementsFromXmlData(data);
            string targetFile = xmlHandler.GetTargetFileFromTPMap(tpMapFile, executionDirectory);

            // FileMode is set on the Session type, not on an instance, before this session is
            // created.
            WeldeMex.Aceit.AceEngine.Session.FileMode = WeldeMex.Aceit.AceEngine.Session.FileModeEnum.Primavera;
            WeldeMex.Aceit.AceEngine.Session session = new WeldeMex.Aceit.AceEngine.Session();
            // The packager and librarian are attached before Open, with the librarian built on
            // that same packager.
            session.Packager = new WeldeMex.Aceit.Workspace.Packager();
            session.Librarian = new WeldeMex.Aceit.Librarian.AceitLibrarian(session.Packager);

            WeldeMex.Aceit.AceEngine.AceError.Code code = session.Open(targetFile);
            // Unlike the other modes, a failed open stops here with an exception carrying the
            // error code.
            if (code != WeldeMex.Aceit.AceEngine.AceError.Code.NoError)
            {
                Console.WriteLine(code.ToString());
                throw new Exception(code.ToString());
            }            

            if (mappedElements.Count < 1)
            {
                throw new Exception("No Mapping data found to put into ACEIT");
            }

            List<AceitElement> elementsFromExcel = new List<AceitElement>();
            // A SortedDictionary enumerates by its int keys, which are the element Order values,
            // so elementsFromExcel comes out in ascending Order; AssignParentness relies on that
            // order.
            foreach (var element in mappedElements)
            {
                elementsFromExcel.Add(element.Value);
            }
            
            AssignParentness(ref elementsFromExcel);

            var firstYear = 0;
            var lastYear = 0;
            if (elementsFromExcel[0].FYNames != null && elementsFromExcel[0].FYNames.Count >= 1)
            {
                firstYear = Convert.ToInt32(elementsFromExcel[0].FYNames[0].ToString().Replace("FY", ""));
                lastYear = Convert.ToInt32(elementsFromExcel[0].FYNames[elementsFromExcel[0].FYNames.Count - 1].ToString().Replace("FY", ""));
                if (firstYear < session.Estimate.Properties.FirstYear)
                {
                    session.Estimate.Properties.FirstYear = firstYear;
                }
                if (lastYear > session.Estimate.Properties.LastYear)
                {
                    session.Estimate.Properties.LastYear = lastYear;
                }
            }

            // Indices run from 0 through Count inclusive, and any null row is skipped.
            for (int i = 0; i <= session.Estimate.Count; i++)
            {
                var row = session.Estimate[i];
                if (row == null) { continue; }
                string name = row.GetAttribute((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.Name);
                name = name.Trim();
                string id = row.GetAttribute((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.ID);
                foreach (var element in elementsFromExcel)
                {
                    string correctedElementId = element.Id;
                    // A map ID without a dot is compared as that ID plus ".0" when the row's ID
                    // contains ".0", so element "3" matches row "3.0". IDs that contain a dot are
                    // compared unchanged.
                    if (id.Contains(".0") && !element.Id.Contains("."))
                    {
                        correctedElementId = element.Id + ".0";
                    }
                    if (element.Name == name && correctedElementId == id)
                    {
                        int index = 0;
                        int column = -1;

                        // The same leaf-only write as in ProcessFromLaunchPad, so parent rows keep
                        // their own values.
                        if (!element.IsParent)
                        {
                            column = session.Estimate.Columns.GetColumnID("Phasing Method");
                            row.SetAttribute(column, "BY");
                            column = session.Estimate.Columns.GetColumnID("Equation / Throughput");
                            row.SetAttribute(column, element.TotalCost.ToString());
                            column = session.Estimate.Columns.GetColumnID("Fiscal Year");
                            row.SetAttribute(column, firstYear.ToString());
                            column = session.Estimate.Columns.GetColumnID("Units");
                            row.SetAttribute(column, "$");
                            foreach (string fyName in element.FYNames)
                            {
                                string replacedName = fyName.Replace("FY", "FY ");
                                column = session.Estimate.Columns.GetColumnID(replacedName);
                                if (column < 1)
                                {
                                    if (session.Estimate.Columns.Add(replacedName, Guid.NewGuid().ToString(), WeldeMex.Aceit.AceEngine.Column.Content.Cost) == null)
                                    {
                                        throw new Exception($"New column: {replacedName} not created");
                                    }

                                    column = session.Estimate.Columns.GetColumnID(replacedName);
                                }
                                row.SetAttribute(column, element.FYTotalCost[index].ToString());
                                index++;
                            }
                        }
                    }
                }
            }
            // Saves over the target file the session was opened from.
            session.SaveAs(targetFile);
            session.Close();
        }

        /// <summary>
        /// Turns each result's field list into an element keyed by its Order, so the returned
        /// dictionary iterates in Order and two results with the same Order make Add throw. Numbers
        /// go through Convert, which parses with the current culture and throws on text that is not
        /// a number.
        /// </summary>
        static SortedDictionary<int, AceitElement> FillAceitElementsFromXmlData(SortedDictionary<Guid, List<string>> data)
        {
            // Fixed positions of the fields in each result list, so every list needs at least ten
            // entries.
            int LaborHoursIndex = 0;
            int LaborDirectCostIndex = 1;
            int NonLaborDirectCostIndex = 2;
            int TotalCostIndex = 3;
            int IDIndex = 4;
            int NameIndex = 5;
            int FYLaborHoursIndex = 6;
            int FYLaborCostIndex = 7;
            int FYNonLaborCostIndex = 8;
            int OrderIndex = 9;
            SortedDictionary<int, AceitElement> retVal = new SortedDictionary<int, AceitElement>();

            foreach (var item in data)
            {                
                AceitElement el = new AceitElement();
                el.Name = item.Value[NameIndex];
                el.Id = item.Value[IDIndex];
                el.LaborCost = Convert.ToDouble(item.Value[LaborDirectCostIndex]);
                el.LaborRequirement = Convert.ToDouble(item.Value[LaborHoursIndex]);
                el.NonLaborCost = Convert.ToDouble(item.Value[NonLaborDirectCostIndex]);
                el.TotalCost = Convert.ToDouble(item.Value[TotalCostIndex]);
                el.Order = Convert.ToInt32(item.Value[OrderIndex]);
                // Each series is a ';'-separated list of pieces such as "FY2020~!~100", and a
                // trailing ';' leaves an empty last piece.
                string[] fyLaborHours = Regex.Split(item.Value[FYLaborHoursIndex], ";");
                string[] fyLaborDirectCosts = Regex.Split(item.Value[FYLaborCostIndex], ";");
                string[] fyNonLaborDirectCosts = Regex.Split(item.Value[FYNonLaborCostIndex], ";");
                List<string> FYNames = new List<string>();
                // FYNames is the union of years from all three series, in first-seen order with
                // duplicates dropped. FYTotalCost holds one total for each of these names, in the
                // same order.
                foreach (string name in YearsFromFYData(fyLaborHours))
                {
                    if (!FYNames.Contains(name))
                    {
                        FYNames.Add(name);
                    }
                }
                foreach (string name in YearsFromFYData(fyLaborDirectCosts))
                {
                    if (!FYNames.Contains(name))
                    {
                        FYNames.Add(name);
                    }
                }
                foreach (string name in YearsFromFYData(fyNonLaborDirectCosts))
                {
                    if (!FYNames.Contains(name))
                    {
                        FYNames.Add(name);
                    }
                }

                el.FYNames = FYNames;
                // These lists hold every number of one series in that series' own order. They line
                // up with FYNames only when the series lists the same years in the same order as
                // the union.
                el.FYLaborRequirement = ValuesFromFYData(fyLaborHours);
                el.FYLaborCost = ValuesFromFYData(fyLaborDirectCosts);
                el.FYNonLaborCost = ValuesFromFYData(fyNonLaborDirectCosts);

                // Yearly totals are the labor and non-labor sums for each name in FYNames, and a
                // year missing from a series adds nothing. Labor hours are not included.
                int loopCount = FYNames.Count;
                // Example: labor costs "FY2020~!~100;FY2021~!~50" and non-labor costs
                // "FY2021~!~25" give FYNames FY2020 and FY2021, with totals 100 and 75.
                for (int i = 0; i < loopCount; i++)
                {
                    double FYCost = 0;
                    FYCost += FYCostForYear(fyLaborDirectCosts, FYNames[i]);
                    FYCost += FYCostForYear(fyNonLaborDirectCosts, FYNames[i]);
                    el.FYTotalCost.Add(FYCost);
                }                                
                retVal.Add(el.Order, el);
            }
            return retVal;
        }

        /// <summary>
        /// Any non-empty piece that does not parse as a number counts as a year name. Empty pieces,
        /// such as from a trailing ";", are skipped.
        /// </summary>
        static List<string> YearsFromFYData(string[] data)
        {
            List<string> names = new List<string>();
            foreach(string item in data)
            {
                // Each piece is split on "~!~" and both halves are tested, so "FY2020~!~100" and
                // "100~!~FY2020" both yield FY2020. A name written only as digits, such as "2020",
                // parses as a number under the current culture and is not returned.
                string[] yearValPair = Regex.Split(item, "~!~");
                foreach(string val in yearValPair)
                {
                    double isADouble = 0;
                    if(!double.TryParse(val, out isADouble) && !string.IsNullOrWhiteSpace(val))
                    {
                        names.Add(val);
                    }
                }
            }
            return names;
        }

        /// <summary>
        /// Sums the values of the pieces in data whose year name is year.
        /// </summary>
        private static double FYCostForYear(string[] data, string year)
        {
            double total = 0;
            foreach (string item in data)
            {
                // Each piece is wrapped in a one-element array so the two parsers judge it alone.
                // With year "FY2021", the piece "FY2021~!~25" adds 25, and a year repeated in the
                // series is added again.
                string[] single = new string[] { item };
                if (YearsFromFYData(single).Contains(year))
                {
                    total += ValuesFromFYData(single).Sum();
                }
            }
            return total;
        }

        /// <summary>
        /// Collects every number in the series in piece order, ignoring year names, so
        /// "FY2020~!~100;FY2021~!~50" gives 100 and 50. A piece with no number adds nothing, which
        /// shifts every later value one place earlier.
        /// </summary>
        static List<double> ValuesFromFYData(string[] data)
        {
            List<double> values = new List<double>();
            foreach (string item in data)
            {
                string[] yearValPair = Regex.Split(item, "~!~");
                foreach (string val in yearValPair)
                {
                    double isADouble = 0;
                    if (double.TryParse(val, out isADouble))
                    {
                        values.Add(isADouble);
                    }                    
                }
            }
            return values;
        }

        /// <summary>
        /// Reads the target estimate named in the map file and passes its rows that have a
        /// non-empty ID to the XML handler as WBS rows with zero cost.
        /// </summary>
        static void GetAceitWBS(string tpMapFile)
        {
            string executionDirectory = AppDomain.CurrentDomain.BaseDirectory;
            var xmlHandler = LaunchPadUtility.GenXmlHandlerFactory.GetXmlHandler(tpMapFile);
            string targetFile = xmlHandler.GetTargetFileFromTPMap(tpMapFile, executionDirectory);

            WeldeMex.Aceit.AceEngine.Session session = new WeldeMex.Aceit.AceEngine.Session();
            session.Packager = new WeldeMex.Aceit.Workspace.Packager();
            session.Librarian = new WeldeMex.Aceit.Librarian.AceitLibrarian(session.Packager);

            WeldeMex.Aceit.AceEngine.AceError.Code code = session.Open(targetFile);
            // A failed open is only printed.
            if (code != WeldeMex.Aceit.AceEngine.AceError.Code.NoError)
            {
                Console.WriteLine(code.ToString());
            }

            List<AceitElement> mappedElements = new List<AceitElement>();
            int order = 1;
            foreach (var row in session.Estimate)
            {
                AceitElement el = new AceitElement();
                el.Name = row.GetAttribute((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.Name);
                el.Id = row.GetAttribute((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.ID);
                el.UniqueId = Guid.NewGuid();
                var strIndent = row.GetAttribute((int)WeldeMex.Aceit.AceEngine.Row.AttributeID.TrueIndent);
                int indent = 0;
                if (!int.TryParse(strIndent, out indent))
                {
                    indent = 0;
                }
                el.Indent = indent;
                el.Order = order;
                // Rows with an empty ID are dropped, but order still advances for them.
                if (el.Id != string.Empty)
                {
                    mappedElements.Add(el);
                }
                order++;
            }
            session.Close(true);           

            List<List<string>> targetData = new List<List<string>>();
            foreach (AceitElement element in mappedElements)
            {
                // Each output row holds the ID, the name and "0".
                List<string> rowDataToSave = new List<string>() { element.Id, element.Name, 0.ToString() };
                targetData.Add(rowDataToSave);
            }

            // The target file's name without its extension is passed to the handler as the
            // execution GUID.
            string executionGuid = Path.GetFileNameWithoutExtension(targetFile);
            StringBuilder populatedInsertString = new StringBuilder();
            // The four fields are joined with the same "~!~" separator that the fiscal-year series
            // use.
            populatedInsertString.Append("Sessoion1");
            populatedInsertString.Append("~!~");
            populatedInsertString.Append("AceitInt.exe");
            populatedInsertString.Append("~!~");
            populatedInsertString.Append("aces");
            populatedInsertString.Append("~!~");
            populatedInsertString.Append("Output");            
            xmlHandler.SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS(targetData, executionGuid, targetFile, String.Empty, executionDirectory, populatedInsertString.ToString(), tpMapFile);
        }
    }
}
