/*
 * Holds a data unit with its conversion factor, measurement and integer type.
 */
namespace TruePlanningXLDomain
{
    public class DataUnitConversion
    {
        public string DataUnit { get; set; }
        public double CVFactor { get; set; }
        public string Measurement { get; set; }
        public int Type { get; set; }
    }
}
