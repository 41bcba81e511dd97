using System;
using System.Collections.Generic;
using System.Linq;

namespace TruePlanningXLDomain
{
    /// <summary>
    /// Class to hold Input def.
    /// </summary>
    public class InputDef
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="InputDef"/> class.
        /// </summary>
        public InputDef()
        {
            // Both lists start empty so Units and Calculators can be read and added to without
            // null checks.
            Units = new List<string>();
            Calculators = new List<string>();
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="InputDef"/> class.
        /// </summary>
        /// <param name="iV">The i v.</param>
        public InputDef(InputDef iV)
        {
            // copy the constructor
            AllowZero = iV.AllowZero;
            // Strings and numbers are copied as values, so the copy is independent of the source
            // for these fields.
            COName = iV.COName;
            DisplayOrder = iV.DisplayOrder; 
            COType = iV.COType;
            DataType = iV.DataType;
            DefaultValue = iV.DefaultValue;
            Description = iV.Description;
            DisplayName = iV.DisplayName;
            FamilyName = iV.FamilyName;
            Id = iV.Id;
            InternalName = iV.InternalName;
            IsGlobal = iV.IsGlobal;
            IsRiskInput = iV.IsRiskInput;
            IsRiskInverted = iV.IsRiskInverted;
            IsTemporal = iV.IsTemporal;
            IsSeperator = iV.IsSeperator;
            IsVisible = iV.IsVisible;
            IsYearly = iV.IsYearly;
            MaxValue = iV.MaxValue;
            MinValue = iV.MinValue;
            Name = iV.Name;
            NumDecimals = iV.NumDecimals;
            OptimisticValue = iV.OptimisticValue;
            ParentId = iV.ParentId;
            PessimisticValue = iV.PessimisticValue;
            RiskMethod = iV.RiskMethod;
            ShortName = iV.ShortName;
            SpreadTypes = iV.SpreadTypes;
            UnitsStr = iV.UnitsStr;
            DataTypeString = iV.DataTypeString;
            COInternalName = iV.COInternalName;
            SupportRange = iV.SupportRange;
            HasGenerator = iV.HasGenerator;

            // Units gets its own new list, so changing the copy's units never changes the
            // source's; iV.Units must not be null or this loop throws.
            Units = new List<string>();
            foreach (string tS in iV.Units)
            { Units.Add(tS); }
            Calculators = iV.Calculators == null ? new List<string>() : new List<string>(iV.Calculators);


        }

        /// <summary>
        /// Gets or sets the AllowZero.
        /// </summary>
        /// <value>The AllowZero.</value>
        public int AllowZero
        { get; set; }

        /// <summary>
        /// Gets or sets the Name of the CO.
        /// </summary>
        /// <value>The Name of the CO.</value>
        public string COName
        { get; set; }

        /// <summary>
        /// Gets or sets the display order.
        /// </summary>
        /// <value>The display order.</value>
        public int DisplayOrder
        { get; set; }

        /// <summary>
        /// Gets or sets the data type.
        /// </summary>
        /// <value>The data type.</value>
        public string DataType
        { get; set; }

        /// <summary>
        /// Gets or sets the default value.
        /// </summary>
        /// <value>The default value.</value>
        public string DefaultValue
        { get; set; }

        /// <summary>
        /// Gets or sets the description.
        /// </summary>
        /// <value>The description.</value>
        public string Description
        { get; set; }

        /// <summary>
        /// Gets or sets the name of the display.
        /// </summary>
        /// <value>The name of the display.</value>
        public string DisplayName
        { get; set; }

        /// <summary>
        /// Gets or sets the name of the family.
        /// </summary>
        /// <value>The name of the family.</value>
        public string FamilyName
        { get; set; }

        /// <summary>
        /// Gets or sets the id.
        /// </summary>
        /// <value>The id.</value>
        public string Id
        { get; set; }

        /// <summary>
        /// Gets or sets the name of the internal.
        /// </summary>
        /// <value>The name of the internal.</value>
        public string InternalName
        { get; set; }

        /// <summary>
        /// Gets or sets whether the input is global.
        /// </summary>
        /// <value>Whether the input is global.</value>
        public int IsGlobal
        { get; set; }

        /// <summary>
        /// Gets or sets whether the input is risk or not.
        /// </summary>
        /// <value>Whether the input is risk or not.</value>
        public int IsRiskInput
        { get; set; }

        /// <summary>
        /// Gets or sets whether the risk is inverted.
        /// </summary>
        /// <value>Whether the risk is inverted.</value>
        public int IsRiskInverted
        { get; set; }

        /// <summary>
        /// Gets or sets whether the input is temporal.
        /// </summary>
        /// <value>Whether the input is temporal.</value>
        public int IsTemporal
        { get; set; }

        /// <summary>
        /// Gets or sets whether the input is a separator.
        /// </summary>
        /// <value>Whether the input is a separator.</value>
        public int IsSeperator
        { get; set; }

        /// <summary>
        /// Gets or sets whether the input is visible.
        /// </summary>
        /// <value>Whether the input is visible.</value>
        public int IsVisible
        { get; set; }

        /// <summary>
        /// Gets or sets whether the input is yearly.
        /// </summary>
        /// <value>Whether the input is yearly.</value>
        public int IsYearly
        { get; set; }

        /// <summary>
        /// Gets or sets the maximum value.
        /// </summary>
        /// <value>The maximum value.</value>
        public double MaxValue
        { get; set; }

        /// <summary>
        /// Gets or sets the minimum value.
        /// </summary>
        /// <value>The minimum value.</value>
        public double MinValue
        { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        { get; set; }

        /// <summary>
        /// Gets or sets the num decimals.
        /// </summary>
        /// <value>The num decimals.</value>
        public int NumDecimals
        { get; set; }

        /// <summary>
        /// Gets or sets the optimistic value.
        /// </summary>
        /// <value>The optimistic value.</value>
        public double OptimisticValue
        { get; set; }

        /// <summary>
        /// Gets or sets the parent id.
        /// </summary>
        /// <value>The parent id.</value>
        public string ParentId
        { get; set; }

        /// <summary>
        /// Gets or sets the pessimistic value.
        /// </summary>
        /// <value>The pessimistic value.</value>
        public double PessimisticValue
        { get; set; }

        /// <summary>
        /// Gets or sets the risk method.
        /// </summary>
        /// <value>The risk method.</value>
        public string RiskMethod
        { get; set; }

        /// <summary>
        /// Gets or sets the name of the short.
        /// </summary>
        /// <value>The name of the short.</value>
        public string ShortName
        { get; set; }

        /// <summary>
        /// Gets or sets the spread types.
        /// </summary>
        /// <value>The spread types.</value>
        public string SpreadTypes
        { get; set; }

        /// <summary>
        /// Gets or sets the units string.
        /// </summary>
        /// <value>The units string.</value>

        public string UnitsStr
        { get; set; }

        /// <summary>
        /// Gets or sets the units.
        /// </summary>
        /// <value>The units.</value>
        public List<string> Units
        { get; set; }

        /// <summary>
        /// Gets or sets the type of the CO.
        /// </summary>
        /// <value>The type of the CO.</value>
        public string COType
        { get; set; }

        /// <summary>
        /// Gets or sets the type of the data.
        /// </summary>
        /// <value>The type of the data.</value>

        public string DataTypeString
        { get; set; }

        /// <summary>
        /// Gets or sets the calculators.
        /// </summary>
        /// <value>The calculators.</value>
        public List<string> Calculators
        { get; set; }

        /// <summary>
        /// Gets or sets the name of the CO internal.
        /// </summary>
        /// <value>The name of the CO internal.</value>
        public string COInternalName
        { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [support range].
        /// </summary>
        /// <value><c>true</c> if [support range]; otherwise, <c>false</c>.</value>
        public int SupportRange
        { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [has generator].
        /// </summary>
        /// <value><c>true</c> if [has generator]; otherwise, <c>false</c>.</value>
        public int HasGenerator
        { get; set; }



        /// <summary>
        /// Gets the findings header.
        /// </summary>
        /// <returns></returns>
        public string GetFindingsHeader()
        {
            // Uses the input's own Name; the overload lets a caller give a different label with
            // the same type and unit rules.
            return GetFindingsHeader(Name);
        }

        /// <summary>
        /// Gets the findings header.
        /// </summary>
        /// <param name="inName">The name.</param>
        /// <returns>returns a string for findings output</returns>
        public string GetFindingsHeader(string inName)
        {
            string ret;
            // The header has the form "name (type;unit;Input)". With DataTypeString "Weight",
            // "Mass" becomes "Mass (Weight;;Input)".
            ret = inName + " (" + GetDataTypeString() + ";;Input)";
            // These composite and currency types carry no single unit, so each is shown as a plain
            // Number with an empty unit.
            foreach (string s in new List<string>()
                {
                    "NumberPerUnitWeight;", "NumberPerSoftwareSize;", "NumbePerSoftwareSize;", "SoftwareSize;", "Software Size;",
                    "HoursPerNumber;", "DefectsPerNumber;",
                    "CurrencyPerNumber;", "Currency;", "CurrencyPerUnitWeight;",
                    "CurrencyPerArea;",
                    "CurrencyPerUnitVolume;",
                    "Monthly;",
                    "CurrencyPerUnitLength;", "CurrencyRate;", "CurrencyPerLength;"
                })
            {
                // Order matters: "CurrencyPerUnitWeight;" and "CurrencyPerLength;" are listed
                // after "Currency;", which does not match them, and must be replaced before the
                // Length and Weight rules below, or they would gain a unit.
                if (ret.Contains(s))
                { ret = ret.Replace(s, "Number;"); }
            }

            // Fills the empty unit slot after the type. "Width (Length;;Input)" becomes "Width
            // (Length;ft;Input)".
            if (ret.Contains("Length;"))
            { ret = ret.Replace("Length;", "Length;ft"); }

            if (ret.Contains("Area;"))
            { ret = ret.Replace("Area;", "Area;ft^2"); }
            if (ret.Contains("Volume;"))
            { ret = ret.Replace("Volume;", "Volume;ft^3"); }
            // Density is checked by its own text; "Density;" does not contain "Weight;", so no
            // double unit arises.
            if (ret.Contains("Density;"))
            { ret = ret.Replace("Density;", "Density;lbs/ft^3"); }
            if (ret.Contains("Weight;"))
            { ret = ret.Replace("Weight;", "Weight;lbs"); }

            // These names take a Number type, but their values are text.
            if (ret.Contains("Component Type (Number;"))
            { ret = ret.Replace("Component Type (Number;", "Component Type (Text;"); }
            if (ret.Contains("Security Level (Number;"))
            { ret = ret.Replace("Security Level (Number;", "Security Level (Text;"); }
            if (ret.Contains("No Upgrades (Number;"))
            { ret = ret.Replace("No Upgrades (Number;", "No Upgrades (Text;"); }
            if (ret.Contains("Upgrade Frequency (Number;"))
            { ret = ret.Replace("Upgrade Frequency (Number;", "Upgrade Frequency (Text;"); }

            // These run after the unit rules, so "Input Length (Length;ft;Input)" becomes "Input
            // Length (Number;ft;Input)" and keeps the "ft" unit.
            if (ret.Contains("Input Duration (Duration;"))
            { ret = ret.Replace("Input Duration (Duration;", "Input Duration (Number;"); }
            if (ret.Contains("Input Length (Length;"))
            { ret = ret.Replace("Input Length (Length;", "Input Length (Number;"); }

            // A temporal input drops all the rewriting above. Note there is no space before "("
            // here, unlike the other headers.
            if (IsTemporal == 1)
            { ret = inName + "(Text;;Input)"; }
            return ret;
        }

        /// <summary>
        /// Splits the unit string.
        /// </summary>
        public void SplitUnitString()
        {
            // Replaces the list instead of adding to it, so calling this twice leaves no
            // duplicates.
            Units.Clear();
            // UnitsStr must not be null. An empty string gives one empty unit, and "ft:in" gives
            // the two units "ft" and "in".
            string[] c = UnitsStr.Split(':');
            for (int i = 0; i < c.Length; i++)
            { Units.Add(c[i]); }
        }

        /// <summary>
        /// Gets the type of the data.
        /// </summary>
        /// <returns>return data type</returns>
        private string GetDataTypeString()
        {
            // A null DataTypeString makes the header "name (;;Input)", which matches none of the
            // rewrite rules.
            return DataTypeString;
        }
    }
}
