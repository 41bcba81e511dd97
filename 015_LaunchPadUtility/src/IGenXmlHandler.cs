using System;
using System.Collections.Generic;

namespace LaunchPadUtility
{
    /// <summary>
    /// Reads and writes one version of the .tpmap schema; GenXmlHandlerFactory picks the version.
    /// </summary>
    public interface IGenXmlHandler
    {
        void SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS(List<List<string>> data, string name, string targetPath, string xmlWithPBS, string appPath, string command, string fileName);
        SortedDictionary<int, List<string>> GetWBSMapFromMapFile(string fileName, string appPath);
        SortedDictionary<Guid, List<List<string>>> GetHoursByMonthPerWbsElement(string fileName, string appPath);
        SortedDictionary<Guid, List<string>> GetWBSResultsFromMapFile(string fileName, string appPath);
        void UpdateXMLForLaunchTypeAndTargetPath(string inboundFileName, string targetPath, string appPath, string outboundFileName);
        string GetTargetFileFromTPMap(string targetpath, string appPath);
        string GetLaunchType(string targetpath, string appPath);
        SortedDictionary<Guid, int> GetWbsIdsInOrder(string fileName, string appPath);
    }
}
