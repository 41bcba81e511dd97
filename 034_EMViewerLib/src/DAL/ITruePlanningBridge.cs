/*
 * Declares the bridge to the external planning application. It opens the application with or
 * without a session, sets the connection and log, and opens or closes projects from the database
 * or a file. It reads the open project's name, id and currency symbol, lists projects, and fills
 * PBS and global cost object trees.
 */
using EMViewerLib.Domain;
using LaunchPadUtility;
using System;
using System.Collections.Generic;

namespace EMViewerLib.DAL
{
    public interface ITruePlanningBridge
    {
        void OpenTruePlanning();
        void OpenTruePlanningNoSession();
        void SetConnectionName(string conName);
        void SetLog(IEMVLog inLog);
        void OpenProject(TPProjectDetails td);
        void OpenProjectFromFile(TPProjectDetails td);
        void CloseProject();
        void CloseTruePlanning();
        string GetFirstConnectionName();
        bool CanConnectDB(string appPath);
        string GetOpenProjectName();
        Guid GetOpenProjectdId();
        string GetOpenProjectCurrencySymbol();
        void CalculateOpenProject();
        List<TPProjectDetails> GetProjectList();
        string GetCOName(Guid Id);
        string GetNoteInfoFromCO(Guid Id);
        /// <summary>
        /// Passed by ref, like gcoNode below, so an implementation may replace the caller's tree
        /// object.
        /// </summary>
        void FillPbsTreeList(ref PBSTreeList pbsTreeList, string appPath, LifeCylcleList lcList);
        void FillGlobalCOTree(ref GCOTreeCostObject gcoNode);
        bool IsTPLicensed();
        void ConfigureEnvironment();
        void UpdateImages(IImageHandler imgH);
    }
}
