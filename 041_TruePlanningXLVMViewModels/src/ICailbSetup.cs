/*
 * Declares the setters through which calibration setup data is pushed in: the choice lists for
 * input A, input B, metric and the three cost-object lists, the selected values, tolerance,
 * maximum tries, two checkbox states and whether target cost-object input is enabled.
 */
using System.Collections.Generic;

namespace TruePlanningXLVM.ViewModels
{
   public interface ICailbSetup
    {
        void SetCalibInputAList(List<string> inputList);
        void SetCalibInputBList(List<string> inputList);
        void SetCalibMetricList(List<string> metricList);
        void SetCalibCOListA(List<string> coList);
        void SetCalibCOListB(List<string> coList);
        void SetCalibCOListM(List<string> coList);

        void SetCalibInputA(string val);
        void SetCalibInputB(string val);
        void SetCalibMetric(string val);
        void SetCalibCO_A(string val);
        void SetCalibCO_B(string val);
        void SetCalibCO_Metric(string val);
        void SetCalibTolerance(double inTol);
        void SetCalibMaxTries(int maxTries);
        void SetDoubleCalibClicked(bool ckbxClicked);
        void SetApplyCalibrations(bool ckbxClicked);
        void SetEnablingOfTargetCOInput(bool enabled);
    }
}
