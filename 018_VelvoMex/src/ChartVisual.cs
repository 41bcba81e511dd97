using System.Windows.Forms.DataVisualization.Charting;

namespace VelvoMex
{
    /// <summary>
    /// Holds the option states that affect how the chart looks.
    /// </summary>
    public class ChartVisual
    {
        public ChartVisual()
        {
            // Defaults are set only in Reset, so a new instance and a reset one always start in
            // the same state.
            Reset();
        }

        /// <summary>
        /// Returns all the toggleable flags back to their defaults.
        /// </summary>
        public void Reset()
        {
            Is3D = false;
            IsCluster = false;
            HasMarker = false;
            IsExploded = false;
            IsStacked = false;
            Is100 = false;
            RadarDrawingStyle = "Area";
            AreaDrawingStyle = "Polygon";
        }

        public bool Is3D { get; set; }
        public bool IsCluster { get; set; }
        public bool HasMarker { get; set; }
        public bool IsExploded { get; set; }
        public bool IsStacked { get; set; }
        public bool Is100 { get; set; }
        /// <summary>
        /// Stored as plain strings; nothing here checks the value, so any text assigned is kept as
        /// is.
        /// </summary>
        public string RadarDrawingStyle { get; set; }
        public string AreaDrawingStyle { get; set; }
    }
}
