/*
 * Extracts a zip archive into a folder and returns its entry names, and builds a new zip from a
 * list of files, both through System.IO.Compression.
 */
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;

namespace LaunchPadUtility
{
    /// <summary>
    /// Uses the .Net ZipFile
    /// </summary>
    public class DotNetZip : IZipHandler
    {
        public List<string> ExtractFiles(string path, string fileName, string targetPath)
        {
            var fileNames = new List<string>();
            // No separator is inserted, so path must already end with one, e.g. "C:\in\" +
            // "a.zip".
            string source = path + fileName;
            System.IO.Compression.ZipFile.ExtractToDirectory(source, targetPath);
            // The archive is opened a second time, read-only, to list entries; FullName keeps
            // folder paths inside the zip.
            using (ZipArchive zip = System.IO.Compression.ZipFile.OpenRead(source))
            {
                foreach (ZipArchiveEntry entry in zip.Entries)
                {
                    fileNames.Add(entry.FullName);
                }
            }
            return fileNames;
        }
        public void CompressFiles(List<string> filesToAdd, string path, string fileName)
        {
            // Unlike ExtractFiles, a backslash is added between path and fileName here.
            string source = path + @"\" + fileName;

            if (File.Exists(source))
                File.Delete(source);
            using (FileStream zipToOpen = new FileStream(source, FileMode.Create))
            {
                using (ZipArchive archive = new ZipArchive(zipToOpen, ZipArchiveMode.Create))
                {
                    foreach (string filename in filesToAdd)
                    {
                        // Missing files are skipped; entries use only the file name, so same-named
                        // files from different folders share one entry name.
                        if (File.Exists(filename))
                            archive.CreateEntryFromFile(filename, Path.GetFileName(filename));
                    }
                }
            }
        }

    }
}
