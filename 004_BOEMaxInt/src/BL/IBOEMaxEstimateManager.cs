/*
 * Contract for the estimate manager: setters for run mode, credentials, selected estimate and
 * target file, then calls that list estimates, pull a WBS or push hours.
 */
using System.Collections.Generic;

namespace BOEMaxInt.BL
{
    public interface IBOEMaxEstimateManager
    {
        List<string> GetEstimateList();
        void SetTargetFile(string filename);
        void SetRunMode(string runMode);
        void SetSelectedEstimate(string estName);
        void SetBOEMaxCredentials(string inUserName, string inPassword);
        void CreateInboundBOEMaxWbs();
        void CreateMapFile();
        void PushDataToBOEMax(string tpMapFile, string targetEstimateName);
    }
}
