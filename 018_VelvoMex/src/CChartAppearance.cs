/*
 * Holds the color palette chosen for a chart, starting at ChartColorPalette.None until CChartModel
 * copies a parsed palette name into it.
 */
using System.Windows.Forms.DataVisualization.Charting;

namespace VelvoMex
{
    public class CChartAppearance
    {
        private ChartColorPalette _colorPalette;
        public ChartColorPalette ColorPalette
        {
            get
            {
                return _colorPalette;
            }
            set
            {
                _colorPalette = value;
            }
        }

        public CChartAppearance()
        {
            _colorPalette = ChartColorPalette.None;
        }
    }
}
