/*
 * Describes one metric by type, id, names, data type and decimal places, and builds its findings
 * column header in the name (type;unit;Metric) form that InputDef uses for inputs.
 */
using System.Collections.Generic;
using System.Linq;

namespace TrueViewerDomain
{
    
    public class MetricDef
    {                
        public string COType { get; set; }
        public string DataType { get; set; }
        public string Description { get; set; }
        public string Id { get; set; }
        public string InternalName { get; set; }        
        public string Name { get; set; }
        public int NumDecimals { get; set; }

        public string GetFindingsHeader()
        {
            return GetFindingsHeader(Name);
        }

        /// <summary>
        /// Applies the same collapse to Number and the same lbs and ft units as InputDef's header,
        /// with Metric in the role field; only the Output Duration and Output Length overrides
        /// differ. Example: "Cost" with DataType "Currency" gives "Cost (Number;;Metric)".
        /// </summary>
        public string GetFindingsHeader(string inName)
        {

            string retVal = inName + " (" + DataType + ";;Metric)";

            List<string> testVals = new List<string>();
            testVals.Add("NumberPerUnitWeight;");
            testVals.Add("NumbePerSoftwareSize;");
            testVals.Add("SoftwareSize;");
            testVals.Add("HoursPerNumber;");
            testVals.Add("DefectsPerNumber;");
            testVals.Add("CurrencyPerNumber;");
            testVals.Add("Currency;");
            testVals.Add("CurrencyPerUnitWeight;");
            testVals.Add("CurrencyPerArea;");

            foreach (string inVal in testVals)
            {
                if (retVal.Contains(inVal))
                {
                    retVal = retVal.Replace(inVal, "Number;");
                }
            }

            if (retVal.Contains("Area;"))
            {
                retVal = retVal.Replace("Area;", "Area;ft^2");
            }
            if (retVal.Contains("Volume;"))
            {
                retVal = retVal.Replace("Volume;", "Volume;ft^3");
            }
            if (retVal.Contains("Density;"))
            {
                retVal = retVal.Replace("Density;", "Density;lbs/ft^3");
            }
            if (retVal.Contains("Weight;"))
            {
                retVal = retVal.Replace("Weight;", "Weight;lbs");
            }


            // Duration and length outputs are reported as Number once the name and type match.
            if (retVal.Contains("Output Duration (Duration;"))
            {
                retVal = retVal.Replace("Output Duration (Duration;", "Output Duration (Number;");
            }
            if (retVal.Contains("Output Length (Length;"))
            {
                retVal = retVal.Replace("Output Length (Length;", "Output Length (Number;");
            }

            return retVal;
        }
    }
}
