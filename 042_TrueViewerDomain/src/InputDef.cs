/*
 * Describes one input: its cost object, data type, limits, risk settings, units and selection
 * choices. It also builds the findings column header from the input's name and data type, in the
 * form name (type;unit;Input). The type field is normalised through a fixed series of string
 * replacements.
 */
using System.Collections.Generic;
using System.Linq;

namespace TrueViewerDomain
{
    public class InputDef
    {                
        public string COName { get; set; }
        public string DataType { get; set; }
        public string DefaultValue { get; set; }
        public string Description { get; set; }
        public string FamilyName { get; set; }
        public string Id { get; set; }
        public string InternalName { get; set; }
        public bool IsRiskInput { get; set; }
        public bool IsRiskInverted { get; set; }
        public bool IsTemporal { get; set; }
        public bool IsYearly { get; set; }
        public double MaxVal { get; set; }
        public double MinVal { get; set; }
        public string Name { get; set; }        
        public int NumDecimals { get; set; }
        public double OptimisticValue { get; set; }
        public double PessimsiticValue { get; set; }
        public string RiskMethod { get; set; }
        public string SpreadTypes { get; set; }
        public List<string> Units { get; set; }
        public List<string> Selections { get; set; }
        public string COType { get; set; }

        /// <summary>
        /// Starts both lists empty so callers can add items without a null check.
        /// </summary>
        public InputDef()
        {
            Units = new List<string>();
            Selections = new List<string>();
        }

        public string GetFindingsHeader()
        {
            return GetFindingsHeader(Name);
        }

        /// <summary>
        /// Builds name + " (" + DataType + ";;Input)" and then edits the type field. Example:
        /// "Mass" with DataType "Weight" gives "Mass (Weight;lbs;Input)", and with
        /// "CurrencyPerArea" gives "Mass (Number;;Input)".
        /// </summary>
        public string GetFindingsHeader(string inName)
        {
            string retVal = inName + " (" + DataType + ";;Input)";

            // Compound and currency types collapse to Number before the unit step below, so they
            // never pick up lbs or ft^2. "NumbePerSoftwareSize;" comes before "SoftwareSize;" so
            // the whole type is replaced rather than only its tail.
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

            // Certain named inputs are then forced to Text or Number, matched on the name together
            // with the opening of the already-normalised type field.
            if (retVal.Contains("Component Type (Number;"))
            {
                retVal = retVal.Replace("Component Type (Number;", "Component Type (Text;");
            }
            if (retVal.Contains("Security Level (Number;"))
            {
                retVal = retVal.Replace("Security Level (Number;", "Security Level (Text;");
            }
            if (retVal.Contains("No Upgrades (Number;"))
            {
                retVal = retVal.Replace("No Upgrades (Number;", "No Upgrades (Text;");
            }
            if (retVal.Contains("Upgrade Frequency (Number;"))
            {
                retVal = retVal.Replace("Upgrade Frequency (Number;", "Upgrade Frequency (Text;");
            }
            if (retVal.Contains("Input Duration (Duration;"))
            {
                retVal = retVal.Replace("Input Duration (Duration;", "Input Duration (Number;");
            }
            if (retVal.Contains("Input Length (Length;"))
            {
                retVal = retVal.Replace("Input Length (Length;", "Input Length (Number;");
            }


            return retVal;
        }
    }


}
