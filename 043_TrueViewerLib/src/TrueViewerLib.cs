/*
 * Declares two contracts, with no implementation here. One is a bridge whose report methods each
 * take a list of DirFileElement and return ExcelData; it also has licensing and setup calls and a
 * log event. The other is a project store that can be searched, listed, dumped and cleared.
 */
using Microsoft.Office.Interop.Excel;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Diagnostics.SymbolStore;
using System.Runtime.Remoting.Messaging;
using TrueViewerDomain;

using TruePlanningApi_16_4;
using System.Security.AccessControl;

namespace TrueViewerLib
{
    public interface ITPBridge
    {
        bool IsLicensed();
        void ConfigureEnvironment();
        ExcelData GenerateFindingsFile(List<DirFileElement> projects);
        /// <summary>
        /// Differs from GenerateFindingsFile only by also taking a list of header strings.
        /// </summary>
        ExcelData GenerateFindingsFileFromTemplate(List<string> providedHeaders, List<DirFileElement> projects);
        event EventHandler<TPBridgeMsg_EventArgs> LogMsgEvent;
        ExcelData GetCostByPhase(List<DirFileElement> projects);
        ExcelData GetProjectEstimatedCost(List<DirFileElement> projects);
        ExcelData GetProjectLaborRequirement(List<DirFileElement> projects);
        ExcelData GetProjectECandLR(List<DirFileElement> projects);
    }

    public interface IDatabase
    {
        /// <summary>
        /// Takes a project together with its PbsElementList and is the only member here that adds
        /// data to the store.
        /// </summary>
        void AddProject(TPProject proj, PbsElementList eList);
        List<string> SearchDB(string sVal);
        List<SearchResults> FTSearchDB(List<string> vals);
        void DumpDatabase(string fileName);
        List<DirFileElement> GetFileList();
        List<DirFileElement> GetPaths(string fileName);
        void ClearDatabase();
        List<string> GetDBStats();
    }

}
