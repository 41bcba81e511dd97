/*
 * Declares the file-system work the rest of the code relies on: choosing project and save-as file
 * names, temp locations, splitting and joining paths, checking, creating and deleting files and
 * directories, and reading or writing text.
 */
using System.Collections.Generic;

namespace TruePlanningXLDAL
{
    public interface IFileBridge
    {
        string GetTPPrjFileName(string suggestedFileName);
        string GetSaveAsFileName(string initialDirectory);
        string GetTempDir();
        string GetTempTpFile();
        string GetDirectoryName(string fileName);
        string GetFileNoExtension(string fileName);
        bool FileExists(string fileName);
        string CombinePath(string a, string b);
        void DeleteFile(string fileName);
        void WriteOutListToFile(string fileName, List<string> data);
        void WriteOutStringToFile(string fileName, string data, bool append);
        bool DirectoryExists(string dirName);
        /// <summary>
        /// Reports its outcome as a bool, unlike DeleteFile, which returns nothing.
        /// </summary>
        bool CreateDirectory(string dirName);
        /// <summary>
        /// Both return lists of strings read from the named file.
        /// </summary>
        List<string> GetAllInputs(string fileName);
        List<string> GetAllMetrics(string fileName);

        string GetFileContents(string fileName);
    }
}
