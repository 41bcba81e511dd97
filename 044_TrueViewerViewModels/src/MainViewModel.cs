using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using TrueViewerDomain;
using TrueViewerLib;
using TrueViewerViewModels.Interfaces;

namespace TrueViewerViewModels
{
    /// <summary>
    /// Tells the main window whether the findings and graph buttons have search results to work on.
    /// </summary>
    public class MainViewModelEnableButtonsEventArgs : EventArgs
    {
        public bool EnableButton { get; private set; }

        public MainViewModelEnableButtonsEventArgs(bool enable)
        {
            EnableButton = enable;
        }
    }

    /// <summary>
    /// The explorer's engine: imports projects into the full-text index, searches it, and builds
    /// findings files and graphs from the projects found. Imports and findings files run on a
    /// background worker and end with IGuiEngine.SetTaskComplete, which gives the GUI back.
    /// </summary>
    public class MainViewModel
    {
        IGuiEngine myEng;
        ITPBridge myBridge = new TPBridge();
        IDatabase myDB = new SLDatabase();
        ExcelAccess myExcel = new ExcelAccess();

        /// <summary>
        /// The projects of the last search, each with the 0-based rows of its matching cost objects.
        /// </summary>
        List<DirFileElement> foundFiles = new List<DirFileElement>();

        public event EventHandler<MainViewModelEnableButtonsEventArgs> EnableFileGenButtonsEvent;

        public MainViewModel(IGuiEngine inEng)
        {
            myEng = inEng;
        }

        public void ConfigureEnvironment()
        {
            myBridge.ConfigureEnvironment();
        }

        public bool IsLicensed()
        {
            return myBridge.IsLicensed();
        }

        public void SetupMainVM()
        {
            myBridge.LogMsgEvent += (sender, e) => myEng.LogMsg(e.Msg);
        }

        public void SingleImport(string fileName)
        {
            RunTask(bw =>
            {
                ImportFile(fileName, bw);
                return string.Format("{0} imported", fileName);
            });
        }

        /// <summary>
        /// Imports every project and template under the folder; a file that fails is listed in the
        /// closing message and the others still go in.
        /// </summary>
        public void BulkImport(string path)
        {
            RunTask(bw =>
            {
                List<string> files = new List<string>();
                GetFilesFromDirectoriesRecursive(path, ref files);
                List<string> failed = new List<string>();
                foreach (string file in files)
                {
                    try
                    {
                        ImportFile(file, bw);
                    }
                    catch (Exception ex)
                    {
                        failed.Add(file + ": " + ex.Message);
                    }
                }
                string msg = string.Format("{0} of {1} files imported", files.Count - failed.Count, files.Count);
                return failed.Count == 0 ? msg : msg + Environment.NewLine + string.Join(Environment.NewLine, failed);
            });
        }

        public void GetFilesFromDirectoriesRecursive(string path, ref List<string> filesFound)
        {
            filesFound.AddRange(Directory.GetFiles(path).Where(f =>
                string.Equals(Path.GetExtension(f), Constants.TPProjectExtension, StringComparison.OrdinalIgnoreCase) ||
                string.Equals(Path.GetExtension(f), Constants.TPTemplateExtesnion, StringComparison.OrdinalIgnoreCase)));
            foreach (string dir in Directory.GetDirectories(path))
            {
                GetFilesFromDirectoriesRecursive(dir, ref filesFound);
            }
        }

        /// <summary>
        /// Full-text search of the index; gives one entry per project file, holding the rows of the
        /// cost objects that matched.
        /// </summary>
        public List<DirFileElement> SearchForFiles(string searchStr)
        {
            foundFiles = new List<DirFileElement>();
            foreach (SearchResults sr in myDB.FTSearchDB(new List<string>() { searchStr }))
            {
                // ProjectPath is the folder and the project name joined by a backslash.
                string folder = sr.ProjectPath.Substring(0, sr.ProjectPath.Length - sr.ProjectName.Length - 1);
                DirFileElement fe = foundFiles.FirstOrDefault(f => f.Path == folder && f.FileName == sr.ProjectName && f.Extension == sr.ProjectExtension);
                if (fe == null)
                {
                    fe = new DirFileElement(folder, sr.ProjectName, sr.ProjectExtension, sr.ProjectVersion);
                    foundFiles.Add(fe);
                }
                fe.AddRowToHighlight(sr.Order);
            }

            EnableFileGenButtons(foundFiles.Count > 0);
            return foundFiles;
        }

        /// <summary>
        /// Opens each found project of that name with its matching rows highlighted. The tree puts
        /// its Top element at position 0, so each row moves down by one.
        /// </summary>
        public void FileSelectedInListBox(string fileName)
        {
            List<DirFileElement> files = foundFiles.Where(f => f.FileName == fileName).ToList();
            myEng.OpenProject(files.Select(f => f.GetFullPath()).ToList(),
                files.Select(f => f.rowsToHighlight.Select(r => r + 1).ToList()).ToList());
        }

        public void FileDataDisplay()
        {
            DirFileRoot root = new DirFileRoot(new DirFileElement(string.Empty, "Root", string.Empty, string.Empty));
            root.FillData(myDB.GetFileList());
            myEng.LaunchFileInfo(new DirectoryTreeViewModel(root, myEng, GetFileStats()));
        }

        /// <summary>
        /// Count of indexed files per version and extension, then the total on an "All" row.
        /// </summary>
        public DataTable GetFileStats()
        {
            DataTable dt = new DataTable();
            dt.Columns.Add(Constants.FileStatVersionHeader);
            dt.Columns.Add(Constants.FileStatExtensionHeader);
            dt.Columns.Add(Constants.FileStatCountHeader, typeof(int));
            foreach (string stat in myDB.GetDBStats())
            {
                string[] parts = stat.Split(';');
                dt.Rows.Add(parts[0], parts[1], Convert.ToInt32(parts[2]));
            }
            dt.Rows.Add(Constants.FileStatAllHeader, Constants.FileStatAllHeader, dt.Rows.Cast<DataRow>().Sum(r => (int)r[Constants.FileStatCountHeader]));
            return dt;
        }

        public void ClearDatabase()
        {
            myDB.ClearDatabase();
            foundFiles.Clear();
            EnableFileGenButtons(false);
        }

        public void DumpDatabase(string fileName)
        {
            myDB.DumpDatabase(fileName);
        }

        public void BuildFindingsFile(string findingsFileName, bool limitPBSElementsbyTemplate)
        {
            List<DirFileElement> projects = GetProjectsForFiles(limitPBSElementsbyTemplate);
            RunTask(bw =>
            {
                myExcel.SaveFile(findingsFileName, myBridge.GenerateFindingsFile(projects));
                return string.Format("Findings file {0} created", findingsFileName);
            });
        }

        public void BuildFindingsFileFromTemplate(string templateFileName, string findingsFileName, bool limitPBSElementsbyTemplate)
        {
            List<DirFileElement> projects = GetProjectsForFiles(limitPBSElementsbyTemplate);
            RunTask(bw =>
            {
                List<string> headers = myExcel.GetFindingsHeaders(templateFileName);
                myExcel.SaveFile(findingsFileName, myBridge.GenerateFindingsFileFromTemplate(headers, projects));
                return string.Format("Findings file {0} created", findingsFileName);
            });
        }

        /// <summary>
        /// Charts cost by phase and labour requirement of every found project into a new workbook.
        /// </summary>
        public void CreatePhaseChart(string fileName)
        {
            try
            {
                List<DirFileElement> projects = GetProjectsForFiles(false);
                myExcel.CreateGraph(fileName, myBridge.GetCostByPhase(projects), myBridge.GetProjectLaborRequirement(projects),
                    "Cost by Phase", "Labor Requirement");
            }
            catch (Exception ex)
            {
                myEng.DisplayMsg(ex.Message);
            }
        }

        /// <summary>
        /// Copies of the found projects; only with limitRows do they keep their matching rows, so the
        /// findings hold just those cost objects and what lies below them.
        /// </summary>
        private List<DirFileElement> GetProjectsForFiles(bool limitRows)
        {
            List<DirFileElement> projects = new List<DirFileElement>();
            foreach (DirFileElement f in foundFiles)
            {
                DirFileElement copy = new DirFileElement(f.Path, f.FileName, f.Extension, f.Version);
                if (limitRows)
                {
                    f.rowsToHighlight.ForEach(copy.AddRowToHighlight);
                }
                projects.Add(copy);
            }
            return projects;
        }

        private void ImportFile(string fileName, BackgroundWorker bw)
        {
            bw.ReportProgress(0, "Importing " + fileName);
            TPProject proj = new TPProject();
            PbsElementList eList = proj.GetPbsFromTpprj(fileName);
            if (eList == null || eList.eleList.Count == 0)
            {
                throw new Exception("Not a project with cost objects");
            }
            myDB.AddProject(proj, eList);
        }

        /// <summary>
        /// Runs the work off the GUI thread; its status lines and its closing message (or error)
        /// come back on the thread that started it.
        /// </summary>
        private void RunTask(Func<BackgroundWorker, string> work)
        {
            BackgroundWorker bw = new BackgroundWorker() { WorkerReportsProgress = true };
            bw.DoWork += (sender, e) => e.Result = work(bw);
            bw.ProgressChanged += (sender, e) => myEng.SetStatusMsg((string)e.UserState);
            bw.RunWorkerCompleted += (sender, e) =>
            {
                myEng.SetStatusMsg(string.Empty);
                myEng.SetTaskComplete(true, e.Error != null ? e.Error.Message : (string)e.Result);
            };
            bw.RunWorkerAsync();
        }

        private void EnableFileGenButtons(bool enable)
        {
            if (EnableFileGenButtonsEvent != null)
            {
                EnableFileGenButtonsEvent(this, new MainViewModelEnableButtonsEventArgs(enable));
            }
        }
    }
}
