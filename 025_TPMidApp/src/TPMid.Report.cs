/*
 * Reads reports for the project already held in tpProj. GetReport fetches one named report for one
 * cost object, and GetReportNames lists the report favourites; each returns grid 0 with column
 * headers through JsonTools. Neither opens a project by name, so an earlier command must have
 * opened one.
 */
using System;
using TruePlanningApi_16_4;
using GridOptions = TruePlanningApi_16_4.GridOptions;
using TPMidShared;

namespace TPMidApp
{
    public partial class TPMid
    {
        /// <summary>
        /// Gets the report grid for a cost object of the open project
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string GetReport(string data)
        {
            // The request is split at every ';' and parts 0 to 2 are read, so fewer than three
            // parts throw and give an Error reply. With no matching cost object, costToken stays
            // an empty string and is still passed. There is no grid-count check, so an empty
            // DataSet throws at GetRowDescriptor and is also answered with an Error.
            string result = string.Empty;

            try
            {
                string[] parts = data.Split(';');
                // Explanation of form for later future developer:
                // parts variable can be:
                // 0 [project full path and source]
                // 1 [cost object name]
                // 2 [report name]

                string prjSrclist = parts[0];
                string projectToken = tpProj.Id.ToString();
                string costToken = string.Empty;
                string costName = parts[1];
                // Cost objects are matched by exact name, and the loop stops at the first match.
                for (int i = 0; i < tpProj.CostObjects.Count; i++)
                {
                    if (tpProj.CostObjects[i].Name == costName) 
                    {
                        costToken = tpProj.CostObjects[i].Id;
                        break;
                    }
                }
                string name = parts[2];

                LogMsg("GetReport - Getting DataSet");
                string engine = "CReportsView";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("ProjectToken", projectToken);
                gridopts.SetFeatureValue("ProjectElementToken",costToken);
                gridopts.SetFeatureValue("Name", name);   // e.g. "Monthly_Phasing_by_Calendar_Year";
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);

                object[,] pkgRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] pkgColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] pkgGrid = (object[,])tpInpDS.GetGrid(0);
                int pkgRowCnt = pkgGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, pkgGrid, pkgRowCnt, pkgRowDesc.GetLength(0), pkgColDesc);

                LogMsg("GetReport - Complete");
                // Want to delete the handle on a big dataset because quite frankly it won't be used again
                tpInpDS.ClearData();
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetReport - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }

        /// <summary>
        /// Takes no input and lists report favourites for tpProj, passing the project token under
        /// the key "projectToken". The DataSet is not cleared afterwards.
        /// </summary>
        private string GetReportNames()
        {
            string result = string.Empty;

            try
            {
                LogMsg("GetReportNames - Getting DataSet");
                string projectToken = tpProj.Id.ToString();
                string engine = "CReportFavoritesView";
                GridOptions gridopts = tpApp.NewGridOptions(engine);
                gridopts.SetFeatureValue("projectToken", projectToken);
                tpApp.GetGridOptions(gridopts);
                tpInpDS = (DataSet)tpApp.GetDataSet(gridopts);
                object[,] pkgRowDesc = (object[,])tpInpDS.GetRowDescriptor(0);
                object[,] pkgColDesc = (object[,])tpInpDS.GetColumnDescriptor(0);
                object[,] pkgGrid = (object[,])tpInpDS.GetGrid(0);
                int pkgRowCnt = pkgGrid.GetLength(0);
                result = JsonTools.GetJsonForSparseGridWithHeaders("NoCommand", string.Empty, pkgGrid, pkgRowCnt, pkgRowDesc.GetLength(0), pkgColDesc);
            }
            catch (Exception ex)
            {
                LogMsg(string.Format("GetReportNames - error: {0}", ex.ToString()));
                result = JsonTools.GenerateSimpleJsonCmdString("Error", ex.ToString());
            }

            return result;
        }
    }
}
