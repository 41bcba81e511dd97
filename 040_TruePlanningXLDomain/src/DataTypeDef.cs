/*
 * Describes a value's data type: its names, whether it is a rate with a numerator and denominator,
 * and whether it is numeric, with both flags held as ints.
 */
namespace TruePlanningXLDomain
{
    public class DataTypeDef
    {
        public string ValueType { get; set; }
        public string ShortName { get; set; }
        public int IsRate { get; set; }
        public string Numerator { get; set; }
        public string Denominator { get; set; }
        public string DisplayName { get; set; }
        public int IsNumeric { get; set; }

        /// <summary>
        /// Defaults leave every string empty and both flags 0, so no field starts null.
        /// </summary>
        public DataTypeDef()
        {
            ValueType = string.Empty;
            ShortName = string.Empty;
            IsRate = 0;
            Numerator = string.Empty;
            Denominator = string.Empty;
            DisplayName = string.Empty;
            IsNumeric = 0;
        }
        /// <summary>
        /// Copies all seven fields from dtd; a null dtd throws NullReferenceException.
        /// </summary>
        public DataTypeDef(DataTypeDef dtd)
        {
            ValueType = dtd.ValueType;
            ShortName = dtd.ShortName;
            IsRate = dtd.IsRate;
            Numerator = dtd.Numerator;
            Denominator = dtd.Denominator;
            DisplayName = dtd.DisplayName;
            IsNumeric = dtd.IsNumeric;
        }
    }
}
