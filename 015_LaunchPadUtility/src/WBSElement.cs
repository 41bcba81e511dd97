/*
 * Represents one work-breakdown element with its identifier, hierarchy position, per-fiscal-year
 * cost lists and totals. It renders its identity either as one quoted CSV row or as a list of
 * strings. Callers fill the properties, then call DumpCSVData or GetQdvData, both of which read
 * only Id, Name and UniqueId.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace LaunchPadUtility
{
    public class WBSElement
    {
        public string Name { get; set; }
        public string Id { get; set; }
        public Guid UniqueId { get; set; }
        public Int32 Indent { get; set; }
        public Int32 Order { get; set; }
        public bool IsParent { get; set; }
        public List<string> FYNames { get; set; }
        public List<Double> FYLaborCost { get; set; }
        public List<Double> FYNonLaborCost { get; set; }
        public List<Double> FYTotalCost { get; set; }
        public List<Double> FYLaborRequirement { get; set; }
        public double LaborRequirement { get; set; }
        public double TotalCost { get; set; }
        public double LaborCost { get; set; }
        public double NonLaborCost { get; set; }

        /// <summary>
        /// All five per-year lists start empty rather than null so callers can Add to them
        /// directly.
        /// </summary>
        public WBSElement()
        {
            IsParent = false;
            FYNames = new List<string>();
            FYLaborCost = new List<double>();
            FYLaborRequirement = new List<double>();
            FYTotalCost = new List<double>();
            FYNonLaborCost = new List<double>();
        }

        /// <summary>
        /// Wraps each field in double quotes and joins them with commas, giving seven fields: Id,
        /// trimmed Name, UniqueId, then four literal zeros. For Id "1.2" and Name " Design " the
        /// row is "1.2","Design","&lt;guid&gt;","0","0","0","0".
        /// </summary>
        public string DumpCSVData()
        {
            StringBuilder retValue = new StringBuilder();
            
            retValue.Append ("\"");
            retValue.Append (this.Id);
            retValue.Append ("\",\"");
            // The constructor never sets Name, so it must be assigned before this call or Trim
            // throws.
            retValue.Append(this.Name.Trim());
            retValue.Append("\",\"");
            retValue.Append (this.UniqueId);
            retValue.Append("\",\"");
            retValue.Append("0");
            retValue.Append("\",\"");
            retValue.Append("0");
            retValue.Append("\",\"");
            retValue.Append("0");
            retValue.Append("\",\"");
            retValue.Append("0");
            retValue.Append("\"");
            
            return retValue.ToString();            
        }

        /// <summary>
        /// Returns the same first three values as the CSV row, in the same order but without
        /// quotes.
        /// </summary>
        public List<string> GetQdvData()
        {
            List<string> retValue = new List<string>();
            retValue.Add(this.Id);
            retValue.Add(this.Name.Trim());
            retValue.Add(this.UniqueId.ToString());

            return retValue;

        }
    }
}
