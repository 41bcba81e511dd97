/*
 * Declares the contract between XML text and the project's WBS and PBS trees. Readers parse an XML
 * string, with an application path, into tree nodes and report the currency symbol through an out
 * parameter. Writers take both trees, result rows and launch data and write them to a named file,
 * and a helper produces XML for an empty project.
 */
using LaunchPadUtility;
using EMViewerLib.Domain;

namespace EMViewerLib.BL
{
    public interface IXmlHandler
    {
        WbsTreeNode FillWbsNodeFromXml(PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol);
        WbsTreeNode FillWbsNodeFromXmlNoAssignment(PBSTreeNode pbsNode, string xml, string appPath, out string currencySymbol);
        /// <summary>
        /// Returns both trees through out parameters instead of filling a PBS node the caller
        /// passes in.
        /// </summary>
        void FillWbsAndPbsNodeFromXml(out WbsTreeNode outWbsTreeNode, out PBSTreeNode outPbsTreeNode, out string currencySymbol, string xml, string appPath, LifeCylcleList lcList);
        string GetEmptyPbsWbsXml(string projName);
        /// <summary>
        /// Keys of the returned dictionary are strings and stay sorted.
        /// </summary>
        System.Collections.Generic.SortedDictionary<string, PbsTreeWbsAssignmentElement> GetGenericAssignments(string xml, string appPath, LifeCylcleList lcList);
        void CreateAndSavetpMapFileforBelroTix(string fullPath);
        void CreateTPMapforBelroTixExport(string projName, System.Guid projId, string currencySymbol, WbsTreeNode wbsNode, PBSTreeNode pbsNode, System.Collections.Generic.List<System.Collections.Generic.List<string>> resultData, LaunchInfo li, string fileName);
        void CreateLaunchingTPMapFile(LaunchInfo.LaunchMode lauchMode, string tempTPMapFile, string targetFile);
        void SaveFullXmlToFile(string projName, System.Guid projId, string currencySymbol, WbsTreeNode wbsNode, PBSTreeNode pbsNode, System.Collections.Generic.List<System.Collections.Generic.List<string>> resultData, LaunchInfo li, string fileName);
        /// <summary>
        /// pbsNode is passed by ref, so an implementation may replace the caller's node, and
        /// wbsIdMap maps one Guid to another.
        /// </summary>
        void AddAssignmentsToExistingWbsPBSFromFile(ref PBSTreeNode pbsNode, WbsTreeNode wbsNode, string fileName, string appPath, System.Collections.Generic.SortedDictionary<System.Guid, System.Guid> wbsIdMap);
        void GetProjectNameandId(out string projName, out System.Guid projId, string xml);
    }
}
