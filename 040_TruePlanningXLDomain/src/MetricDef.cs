using System;
using System.Collections.Generic;
using System.Linq;

namespace TruePlanningXLDomain
{
    /// <summary>
    /// Class to holder metrics.
    /// </summary>
    public class MetricDef
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MetricDef"/> class.
        /// </summary>
        public MetricDef()
        { 
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="MetricDef"/> class.
        /// </summary>
        /// <param name="inD">The in d.</param>
        public MetricDef(MetricDef inD)
        {
            // copy constructor
            COType = inD.COType;
            // Every field is copied. A default-built MetricDef leaves these strings null and the
            // numbers zero.
            DisplayOrder = inD.DisplayOrder;
            DataType = inD.DataType;
            Description = inD.Description;
            Id = inD.Id;
            InternalName = inD.InternalName;
            IsSeparator = inD.IsSeparator;
            IsVisible = inD.IsVisible;
            Name = inD.Name;
            NumDecimals = inD.NumDecimals;
            ParentId = inD.ParentId;
            ShortName = inD.ShortName;
            DataTypeString = inD.DataTypeString;
            GlobalSiblingName = inD.GlobalSiblingName;
        }

        /// <summary>
        /// For a global metric, the cost object (or its "_#" base) whose siblings share it.
        /// </summary>
        public string GlobalSiblingName { get; set; }

        /// <summary>
        /// Gets or sets the type of the CO.
        /// </summary>
        /// <value>The type of the CO.</value>
        public string COType
        { get; set; }

        /// <summary>
        /// Gets or sets the display order.
        /// </summary>
        /// <value>The display order.</value>
        public int DisplayOrder
        { get; set; }

        /// <summary>
        /// Gets or sets the type of the data.
        /// </summary>
        /// <value>The type of the data.</value>
        public string DataType
        { get; set; }

        /// <summary>
        /// Gets or sets the description.
        /// </summary>
        /// <value>The description.</value>
        public string Description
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
        /// Gets or sets the is separator.
        /// </summary>
        /// <value>The is separator.</value>
        public int IsSeparator
        { get; set; }

        /// <summary>
        /// Gets or sets the is visible.
        /// </summary>
        /// <value>The is visible.</value>
        public int IsVisible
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
        /// Gets or sets the parent id.
        /// </summary>
        /// <value>The parent id.</value>
        public string ParentId
        { get; set; }

        /// <summary>
        /// Gets or sets the name of the short.
        /// </summary>
        /// <value>The name of the short.</value>
        public string ShortName
        { get; set; }

        /// <summary>
        /// Gets or sets the type of the data.
        /// </summary>
        /// <value>The type of the data.</value>
        public string DataTypeString
        { get; set; }

        /// <summary>
        /// Gets the findings header.
        /// </summary>
        /// <returns>returns the header</returns>
        public string GetFindingsHeader()
        {
            // Same rules as InputDef, but labelled "Metric" and with no temporal or text-type
            // cases.
            return GetFindingsHeader(Name);
        }

        /// <summary>
        /// Gets the findings header.
        /// </summary>
        /// <param name="inName">The in name.</param>
        /// <returns>returns the findings header</returns>
        public string GetFindingsHeader(string inName)
        {
            string ret;
            // The header is "name (type;unit;Metric)". With DataTypeString "Area", "Floor" becomes
            // "Floor (Area;;Metric)" and then "Floor (Area;ft^2;Metric)".
            ret = inName + " (" + GetDataTypeString() + ";;Metric)";
            foreach (string s in new List<string>()
                {
                    "NumberPerUnitWeight;", "NumbePerSoftwareSize;", "SoftwareSize;", "Software Size;",  
                    "HoursPerNumber;", "DefectsPerNumber;",
                    "CurrencyPerNumber;", "Currency;", "CurrencyPerUnitWeight;",
                    "CurrencyPerArea;",
                    "CurrencyPerUnitVolume;",
                    "Monthly;",
                    "CurrencyPerUnitLength;", "CurrencyRate;", "CurrencyPerLength;"
                })
            {
                // Currency and rate types become Number before the Length and Weight rules, so
                // they are never given "ft" or "lbs".
                if (ret.Contains(s))
                { ret = ret.Replace(s, "Number;"); }
            }

            if (ret.Contains("Length;"))
            { ret = ret.Replace("Length;", "Length;ft"); }
           
            if (ret.Contains("Area;"))
            { ret = ret.Replace("Area;", "Area;ft^2"); }
            if (ret.Contains("Volume;"))
            { ret = ret.Replace("Volume;", "Volume;ft^3"); }
            if (ret.Contains("Density;"))
            { ret = ret.Replace("Density;", "Density;lbs/ft^3"); }
            if (ret.Contains("Weight;"))
            { ret = ret.Replace("Weight;", "Weight;lbs"); }

            // This runs after the unit step, so the unit stays: "Output Length (Length;ft;Metric)"
            // becomes "Output Length (Number;ft;Metric)".
            if (ret.Contains("Output Duration (Duration;"))
            { ret = ret.Replace("Output Duration (Duration;", "Output Duration (Number;"); }
            if (ret.Contains("Output Length (Length;"))
            { ret = ret.Replace("Output Length (Length;", "Output Length (Number;"); }
            return ret;
        }

        /// <summary>
        /// Gets the type of the data.
        /// </summary>
        /// <returns>returns the data type</returns>
        private string GetDataTypeString()
        {
            return DataTypeString;
        }
    }
}
