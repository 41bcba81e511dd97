namespace VelvoMex
{
    /// <summary>
    /// The Data tab settings
    /// </summary>
    public class CShowDataAndStatistics
    {
        /// <summary>
        /// All options start false here, unlike the DefaultValue(true) the property grid shows for
        /// the finding options.
        /// </summary>
        public CShowDataAndStatistics()
        {
            // data and statistics - show data
            ShowFindingData = false;

            // data and statistics - statistics
            ShowFindingRange = false;
            ShowFindingMean = false;
            ShowFindingMedian = false;

            // data and statistics - show tooltip
            ShowInputCurrentValue = false;
            ShowInputUncertainty = false;
        }

        public bool ShowFindingData { get; set; }
        public bool ShowFindingRange { get; set; }
        public bool ShowFindingMean { get; set; }
        public bool ShowFindingMedian { get; set; }
        public bool ShowInputCurrentValue { get; set; }
        public bool ShowInputUncertainty { get; set; }
    }
}
