/*
 * Gets report names from the brain when constructed and preselects the first one. If the list is
 * empty, selectedReportName stays null. OKClicked builds a report sheet for the chosen name and
 * PBS row through the brain and discards the returned array. isCanceled starts false.
 */
using System;
using System.Collections.Generic;
using TruePlanningXLBrain;

namespace TruePlanningXLVM.ViewModels
{
    public class ReportsViewModel 
    {
        IBrain myBrain;
        public List<string> reportNames;
        public string selectedReportName;
        public int pbsRow;
        public string projectElementInfo;
        public Boolean isCanceled;

        public ReportsViewModel(IBrain brain, int pbsRow)
        {
            projectElementInfo = string.Empty;
            this.pbsRow = pbsRow;
            reportNames = brain.GetReportNames();
            if(reportNames.Count > 0)
            {
                selectedReportName = reportNames[0];
            }
            isCanceled = false;
            myBrain = brain;
        }
        public void OKClicked()
        {
            isCanceled = false;
            CreateReportSheet(selectedReportName, pbsRow);
        }

        /// <summary>
        /// Passes the call straight to the brain and returns its array unchanged.
        /// </summary>
        public object[,] CreateReportSheet(string selectedReportName ,int pbsRow)
        {
            return myBrain.CreateReportSheet(selectedReportName, pbsRow);
        }

    }
}
