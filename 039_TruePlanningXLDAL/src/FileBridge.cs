using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace TruePlanningXLDAL
{
    /// <summary>
    /// File system helpers and the project file dialogs; a cancelled dialog gives an empty name.
    /// </summary>
    public class FileBridge : IFileBridge
    {
        private const string ProjectFilter = "TruePlanning Project (*.tpprj)|*.tpprj";

        public string GetTPPrjFileName(string suggestedFileName)
        {
            using (var dlg = new OpenFileDialog { Filter = ProjectFilter, FileName = suggestedFileName })
            {
                return dlg.ShowDialog() == DialogResult.OK ? dlg.FileName : string.Empty;
            }
        }

        public string GetSaveAsFileName(string initialDirectory)
        {
            using (var dlg = new SaveFileDialog { Filter = ProjectFilter, InitialDirectory = initialDirectory })
            {
                return dlg.ShowDialog() == DialogResult.OK ? dlg.FileName : string.Empty;
            }
        }

        public string GetTempDir() { return Path.GetTempPath(); }

        public string GetTempTpFile() { return Path.ChangeExtension(Path.GetTempFileName(), ".tpprj"); }

        public string GetDirectoryName(string fileName) { return Path.GetDirectoryName(fileName); }

        public string GetFileNoExtension(string fileName) { return Path.GetFileNameWithoutExtension(fileName); }

        public bool FileExists(string fileName) { return File.Exists(fileName); }

        public string CombinePath(string a, string b) { return Path.Combine(a, b); }

        public void DeleteFile(string fileName) { File.Delete(fileName); }

        public void WriteOutListToFile(string fileName, List<string> data) { File.WriteAllLines(fileName, data); }

        public void WriteOutStringToFile(string fileName, string data, bool append)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(fileName));
            if (append)
            {
                File.AppendAllText(fileName, data);
            }
            else
            {
                File.WriteAllText(fileName, data);
            }
        }

        public bool DirectoryExists(string dirName) { return Directory.Exists(dirName); }

        public bool CreateDirectory(string dirName) { return Directory.CreateDirectory(dirName).Exists; }

        public List<string> GetAllInputs(string fileName) { return File.ReadAllLines(fileName).ToList(); }

        public List<string> GetAllMetrics(string fileName) { return File.ReadAllLines(fileName).ToList(); }

        public string GetFileContents(string fileName) { return File.ReadAllText(fileName); }
    }
}
