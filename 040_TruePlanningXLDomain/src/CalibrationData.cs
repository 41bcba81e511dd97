/*
 * Holds the settings and running state for one calibration: which cost objects, inputs and metric
 * take part, the tolerance and try limit, the current high, low and middle trial values with their
 * per-input counterparts, the target and the original values, and the result message and
 * completion flag. Every member is a plain property, so outside code reads and writes all of it
 * and keeps these values consistent between steps.
 */
namespace TruePlanningXLDomain
{
    public class CalibrationData
    {

        /// <summary>
        /// Tolerance .01 and 100 tries are the only starting values that differ from the defaults.
        /// Every other number begins at 0, strings at null and IsInverted at false, so callers must
        /// set the target and inputs before use.
        /// </summary>
        public CalibrationData()
        {
            CalibrationTolerance = .01;
            CalibrationMaxTries = 100;
            CalibrationComplete = false;
        }

        public string CalibrationCOA { get; set; }
        public string CalibrationCOB { get; set; }
        public string CalibrationCOMetric { get; set; }
        public string CalibrationInputA { get; set; }
        public string CalibrationInputB { get; set; }
        public string CalibrationMetric { get; set; }
        public double CalibrationTolerance { get; set; }
        public int CalibrationMaxTries { get; set; }
        public double CurTargetValue { get; set; }
        public double CurMidVal { get; set; }
        public double CurHighVal { get; set; }
        public double CurLowVal { get; set; }
        public double CurMidSVal { get; set; }
        public double CurMidEVal { get; set; }
        public double HighValS { get; set; }
        public double LowValS { get; set; }
        public double HighValE { get; set; }
        public double LowValE { get; set; }
        public double DecS { get; set; }
        public double DecE { get; set; }
        public int TryCnt { get; set; }
        public double MaxTarget { get; set; }
        public double MinTarget { get; set; }
        public string ResultMsg { get; set; }
        public int Row { get; set; }
        public string PbsElementName { get; set; }
        public bool CalibrationComplete { get; set; }
        public double OriginalInputAVal { get; set; }
        public double OriginalInputBVal { get; set; }
        public double OriginalTargetValue { get; set; }
        public bool IsInverted { get; set; }
    }
}
