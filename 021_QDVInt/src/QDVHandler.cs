/*
 * Bridges a zipped QDV archive (an Excel workbook plus, optionally, a .tpmap file) and the
 * TrueMapper program. ProcessArgs picks a route from the single argument. For an argument
 * containing "tpqdv", it extracts the workbook's WBS rows into a temporary map, runs TrueMapper on
 * it and waits, then writes the map's results back into the workbook and rezips both into the
 * archive. For an argument containing "tpmap", it reads launch info and does only the load half or
 * only the save half. Extraction goes to the system temp folder, and extracted files are deleted
 * afterwards.
 */
using System;
using System.IO;
using System.Data;
using System.Linq;
using System.Text;
using System.Collections.Generic;
using System.Diagnostics;
using LaunchPadUtility;

namespace QDVInt
{
    public class QDVHandler
    {
        public List<string> args;
        /// <summary>
        /// Replaced during loading and saving by whatever handler the factory picks for the map
        /// file at hand, so it does not stay the injected one.
        /// </summary>
        IGenXmlHandler _xmlHandler;
        IZipHandler _zipHandler;
        IExcelAccess _excelHandler;
        /// <summary>
        /// Full path of the workbook extracted by the latest load; set only in LoadDataFromQVDFile.
        /// </summary>
        string _QdvExcelFileName;
        /// <summary>
        /// Stays empty until a load finds a map file in the archive; DoesMapWBSMatchExcel treats
        /// empty as a new QDV with nothing to match.
        /// </summary>
        string _QdvTPMapFileName;
        /// <summary>
        /// Used only as the app path when reading the WBS map; other calls get appPath passed in.
        /// </summary>
        string _appPath;
        public QDVHandler(IGenXmlHandler inXmlHandler, IZipHandler inZH, IExcelAccess inEH, string appPath)
        {
            args = new List<string>();
            _xmlHandler = inXmlHandler;
            _zipHandler = inZH;
            _excelHandler = inEH;
            _QdvExcelFileName = string.Empty;
            _QdvTPMapFileName = string.Empty;
            _appPath = appPath;
        }

        //Launches TP when "tpqdv" file is called as a parameter.
        //Loads or saves the embedded TPMap when "tpmap" file is called as a parameter
        public void ProcessArgs(List<string> inArgs, string appPath)
        {
            // This check sits outside the try, so its exception reaches Main rather than being
            // printed below.
            if (inArgs.Count() != 1)
                throw new Exception("Only one command line argument should be provided");

            try
            {
                string FirstArg = inArgs.First();

                // The tests use Contains rather than the extension, and "tpqdv" is tested first,
                // so a path containing both words takes this branch.
                if (FirstArg.Contains("tpqdv")) //Open a tpqdv file
                {
                    // An empty target makes the load write to a fresh temporary .tpmap, which
                    // TrueMapper then opens and the save reads back after TrueMapper exits.
                    string tpMapPath = LoadDataFromQVDFile(FirstArg, string.Empty, appPath);
                    Console.WriteLine("TP Map path: " + tpMapPath);
                    Console.WriteLine("App Path: " + appPath);
                    LaunchTP(appPath, tpMapPath);
                    SaveDataToTPQdvFile(tpMapPath, FirstArg, appPath);
                    Console.WriteLine("Provided file path: " + FirstArg);
                }
                else if (FirstArg.Contains("tpmap"))
                {
                    // The launch mode and file pair come from the map file itself; modes other
                    // than the two below fall through with nothing done.
                    LaunchInfo TPMInfo = GenXmlHandlerFactory.GetLoadTypeAndFile(FirstArg);
                    if (TPMInfo.curLaunchMode == LaunchInfo.LaunchMode.QDVTPMLoad)
                    {
                        // TargetFile is the archive to read and LaunchFileName the map to write.
                        string qdvpath = LoadDataFromQVDFile(TPMInfo.TargetFile, TPMInfo.LaunchFileName, appPath);
                    }
                    else if (TPMInfo.curLaunchMode == LaunchInfo.LaunchMode.TPMSaveToTPM)
                    {
                        if(TPMInfo.LaunchFileName == string.Empty)
                        {
                            throw new Exception("TPQDV filename not provided for save. Save cannot be made");
                        }
                        // Here LaunchFileName is the map whose results are read and TargetFile the
                        // archive that is rewritten.
                        SaveDataToTPQdvFile(TPMInfo.LaunchFileName, TPMInfo.TargetFile, appPath);
                        
                    }                                       
                }
                else
                {
                    throw new Exception("Provided path needs to to supply the path to a *.tpqdv or *.tpmap file");
                }
            }
            catch (Exception e)
            {
                // Every failure inside the try ends here, so the process then returns normally
                // after printing the exception.
                Console.WriteLine(e.ToString());
                Console.WriteLine("Press Enter to exit");
            }
        }

        public string LoadDataFromQVDFile(string QdvFileName, string targetSaveFile, string appPath)
        {
            string tpMapPath = targetSaveFile;
            if(tpMapPath == string.Empty)
            {
                tpMapPath = GetTempTPMapFullPath();
            }
                        

            // The zip handler takes directory and file name separately, and GetDirectoryName
            // returns no trailing backslash, so one is appended.
            string directory = Path.GetDirectoryName(QdvFileName) + @"\";
            string fileName = Path.GetFileName(QdvFileName);
            string extractDir = Path.GetTempPath();

            List<string> files = _zipHandler.ExtractFiles(directory, fileName, extractDir); //our path ending with '\' is intentional

            // One entry means the archive holds no saved map yet, so a new map is built from the
            // workbook alone; two entries mean a map is stored alongside it.
            if (files.Count() == 1) //only the xlsx
            {
                // Contains matches ".xlsx" anywhere in the entry name, not only as the extension.
                var excelFiles = files.Where(q => q.Contains(".xlsx"));
                if(excelFiles.Count() != 1)
                {
                    throw new Exception("QDV zip file did not contain the expected Excel file.");
                }
                _QdvExcelFileName = GetExtractedFilePath(extractDir, excelFiles.First());
                SortedDictionary<int, List<string>> wbsData = _excelHandler.GetWBSFromQDV(_QdvExcelFileName);
                List<List<string>> wbsList = new List<List<string>>();
                // Rows arrive in key order from the sorted dictionary, and each needs at least two
                // cells since cells 0 and 1 are read. Rows with an empty cost center cell are
                // dropped, as are header rows whose second cell reads WBS in any case.
                foreach(var wbsRow in wbsData)
                {
                    if (wbsRow.Value[0] == "") //costCenter
                        continue;
                    if (wbsRow.Value[1].ToUpper() == "WBS") //Wbs
                        continue;
                    wbsList.Add(wbsRow.Value);
                }
                // With no existing map, an empty string is passed where the two-file branch passes
                // the extracted map.
                _xmlHandler.SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS(wbsList, "QDV", QdvFileName,
                                                                                            string.Empty, appPath, GetCommandString(),
                                                                                            tpMapPath);
            }
            else if (files.Count() == 2) //the xlsx and tpmap
            {
                var excelFiles = files.Where(q => q.Contains(".xlsx"));
                if (excelFiles.Count() != 1)
                {
                    throw new Exception("QDV zip file did not contain the expected Excel file.");
                }
                _QdvExcelFileName = GetExtractedFilePath(extractDir, excelFiles.First());

                string tpMapFile = string.Empty;
                var mapFiles = files.Where(q => q.Contains(".tpmap"));
                if (mapFiles.Count() != 1)
                {
                    throw new Exception("QDV zip file did not contain the expected tpmap file");
                }
                _QdvTPMapFileName = GetExtractedFilePath(extractDir, mapFiles.First());
                SortedDictionary<int, List<string>> wbsData = _excelHandler.GetWBSFromQDV(_QdvExcelFileName);

                //Check for bad encoding label
                string _tempNewTpMapFile = _QdvTPMapFileName;
                // When the label is fixed, the factory returns a different path; that copy is used
                // from here on and deleted at the end of the branch.
                if(GenXmlHandlerFactory.FileContainsBadEncodingLabel(_tempNewTpMapFile))
                {
                    _tempNewTpMapFile = GenXmlHandlerFactory.FixBadEncodingLabel(_tempNewTpMapFile);
                }

                _xmlHandler = GenXmlHandlerFactory.GetXmlHandler(_tempNewTpMapFile);                
                SortedDictionary<int, List<string>> mapWBSData = _xmlHandler.GetWBSMapFromMapFile(_tempNewTpMapFile, _appPath);



                // If the map's WBS differs from the workbook's, a new map is generated from the
                // workbook with the old map passed in. Otherwise the existing map is only
                // rewritten with launch type and target path pointing at tpMapPath.
                if (!DoesMapWBSMatchExcel(wbsData, mapWBSData)) //tell xml handler to make a new WBS adding cost
                {
                    List<List<string>> wbsExcelList = new List<List<string>>();
                    foreach (var wbsRow in wbsData)
                    {
                        if (wbsRow.Value[0] == "") //costCenter
                            continue;
                        if(wbsRow.Value[1].ToUpper() == "WBS") //Wbs
                            continue;                        
                        wbsExcelList.Add(wbsRow.Value);
                    }
                    // Generation uses the current handler rather than the one picked for reading
                    // the old map.
                    _xmlHandler = GenXmlHandlerFactory.GetCurrentHandler();
                    _xmlHandler.SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS(wbsExcelList, "QDV", QdvFileName,
                                                                                                _tempNewTpMapFile, appPath, GetCommandString(),
                                                                                                tpMapPath);
                }
                else
                {
                    _xmlHandler.UpdateXMLForLaunchTypeAndTargetPath(_tempNewTpMapFile, QdvFileName, appPath, tpMapPath);
                }

                if(_tempNewTpMapFile != _QdvTPMapFileName)
                {
                    GenXmlHandlerFactory.DeleteTempXmlFile(_tempNewTpMapFile);
                }
            }
            else
            {
                throw new Exception("Invalid number of files in QDV provided zip file");
            }

            // Extracted entries are removed from the temp folder; the map at tpMapPath is not
            // among them and is returned for the caller.
            foreach (var item in files)
            { 
                File.Delete(GetExtractedFilePath(extractDir, item));
            }
            return tpMapPath;
        }

        /// <summary>
        /// Joins four fields with the "~!~" separator, giving
        /// "TPQDV~!~QdvInt.exe~!~tpqdv~!~Output", which is passed to the XML handler along with the
        /// WBS data.
        /// </summary>
        private string GetCommandString()
        {
            StringBuilder output = new StringBuilder();
            output.Append("TPQDV");
            output.Append("~!~");
            output.Append("QdvInt.exe");
            output.Append("~!~");
            output.Append("tpqdv");
            output.Append("~!~");
            output.Append("Output");
            return output.ToString();
        }

        /// <summary>
        /// Compares every workbook row against the map row with the same key: a missing key or a
        /// different cell count fails, and cells are compared case-insensitively. Map keys absent
        /// from the workbook are never checked, so excel {1:[A,wbs]} against map {1:[a,WBS],
        /// 2:[...]} still matches, and an empty workbook matches once a map file is known.
        /// </summary>
        public bool DoesMapWBSMatchExcel(SortedDictionary<int, List<string>> excelData, SortedDictionary<int, List<string>> mapData)
        {
            //Check if QDV is new
            if(_QdvTPMapFileName == string.Empty)
            {
                return false;
            }


            bool successFullMatch = true;

            foreach (var item in excelData){
                if (!mapData.Keys.Contains(item.Key))
                {
                    successFullMatch = false;
                    break;
                }
                if (mapData[item.Key].Count() != excelData[item.Key].Count())
                {
                    successFullMatch = false;
                    break;
                }
                for (int i = 0; i < excelData[item.Key].Count(); i++)
                    if (string.Compare(mapData[item.Key][i], excelData[item.Key][i], true) != 0)
                    {
                        successFullMatch = false;
                        break;
                    }
            }

            return successFullMatch;
        }

        /// <summary>
        /// GetTempFileName creates an empty file to reserve a unique name, which is then deleted
        /// and reused with a .tpmap extension, for example tmp1A2B.tmp becoming tmp1A2B.tpmap in
        /// the same folder. The .tpmap path is also deleted so the load starts with nothing there.
        /// </summary>
        string GetTempTPMapFullPath()
        {

            string tempFile = Path.GetTempFileName();
            File.Delete(tempFile);
            string tempFileName = Path.GetFileNameWithoutExtension(tempFile);
            string targetMapFile = Path.GetDirectoryName(tempFile) + @"\" + tempFileName + @".tpmap";
            File.Delete(targetMapFile); //remove if it exists
            return targetMapFile;
        }

        void LaunchTP(string appPath, string tpMapPath)
        {
            // The executable path is built by plain concatenation, so appPath must end with a
            // directory separator.
            Process p = Process.Start(new ProcessStartInfo(appPath + "TrueMapper.exe", Utility.AddQuotes(tpMapPath)));
            p.EnableRaisingEvents = true;
            p.Exited += new EventHandler(myProcExited);
            // Blocks until TrueMapper exits or 14,400,000 ms (four hours) pass; the save that
            // follows runs either way.
            p.WaitForExit(14400000);
        }

        private void myProcExited(object sender, EventArgs e)
        {
        }

        private SortedDictionary<Guid, List<string>> GetQDVDataFromTPMap(string fileName, string appPath)
        {
            // Swaps the shared handler field for one suited to this map, and later calls see that
            // handler too.
            _xmlHandler = GenXmlHandlerFactory.GetXmlHandler(fileName);
            var ret =_xmlHandler.GetWBSResultsFromMapFile(fileName, appPath);
            return ret;
        }

        /// <summary>
        /// Reads the map's WBS results, keyed by Guid, and writes them into a workbook freshly
        /// extracted from the archive. It then rezips the workbook and the map under the archive's
        /// own name and folder.
        /// </summary>
        private void SaveDataToTPQdvFile(string tpMapFile, string tpQDVFile, string appPath)
        {
            var wbsData = GetQDVDataFromTPMap(tpMapFile, appPath);

            string directory = Path.GetDirectoryName(tpQDVFile) + @"\";
            string fileName = Path.GetFileName(tpQDVFile);
            string extractDir = Path.GetTempPath();

            List<string> files = _zipHandler.ExtractFiles(directory, fileName, extractDir);
            // The first entry whose name contains "xlsx" is used; any others are ignored.
            var excelFile = files.Where(x => x.Contains("xlsx"));

            if (excelFile.Count() < 1)
                throw new Exception("TPQDV file did not contain an xlsx file");

            var excelFileName = GetExtractedFilePath(extractDir, excelFile.First().ToString());

            _excelHandler.StoreDataInQDVExcel(excelFileName, wbsData, null);

            List<string> fileNames = new List<string>() { excelFileName, tpMapFile };
            _zipHandler.CompressFiles(fileNames, Path.GetDirectoryName(tpQDVFile), Path.GetFileName(tpQDVFile));

            // The map passed in is deleted too, whether it was the temporary map from a load or a
            // map named on the command line.
            foreach (var f in fileNames)
            {
                File.Delete(f);
            }

            // File.Delete does nothing for a missing file, so reaching the already deleted
            // workbook again here does not throw.
            foreach (var item in files)
            {
                File.Delete(GetExtractedFilePath(extractDir, item));
            }
        }

        /// <summary>
        /// Resolves an entry name against the extraction folder and throws if the result lies
        /// outside it, for example "..\a.xlsx". The trailing separator is added first so that a
        /// sibling folder such as Temp2 does not pass the prefix check for Temp.
        /// </summary>
        private static string GetExtractedFilePath(string extractDir, string entryName)
        {
            string baseDir = Path.GetFullPath(extractDir);
            if (!baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()))
                baseDir += Path.DirectorySeparatorChar;
            string fullPath = Path.GetFullPath(Path.Combine(baseDir, entryName));
            if (!fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase))
                throw new Exception("Zip entry is outside the extraction folder: " + entryName);
            return fullPath;
        }
    }
}
