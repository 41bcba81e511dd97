/*
 * Declares extracting an archive into a target path, which returns a string list, and compressing
 * listed files into one.
 */
using System.Collections.Generic;

namespace EMViewerLib.DAL
{
    public interface IZipHandler
    {
        List<string> ExtractFiles(string path, string filename, string targetPath);
        void CompressFiles(List<string> filesToAdd, string path, string fileName);
    }
}
