using System.Collections.Generic;

namespace LaunchPadUtility
{
    public interface IZipHandler
    {
        List<string> ExtractFiles(string path, string fileName, string targetPath);
        void CompressFiles(List<string> filesToAdd, string path, string fileName);
    }
}
