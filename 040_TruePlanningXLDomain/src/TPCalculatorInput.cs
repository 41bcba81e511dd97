/*
 * Flat record of one calculator input's metadata. CheckCalcId matches a dotted four-part
 * identifier against this object's own names.
 */
using System;

namespace TruePlanningXLDomain
{
	public class TPCalculatorInput
	{
		public Guid CalculatorInputId { get; set; }
		public string FamilyName { get; set; }
		public string COName { get; set; }
		public string InputName { get; set; }
		public string CalculatorName { get; set; }
		public double MinVal { get; set; }
		public double MaxVal { get; set; }
		public string ShortName { get; set; }
		public string Name { get; set; }
		public int HasSelection { get; set; }
		public int AllowZero { get; set; }
        public int IsVisible { get; set; }
        public string Unit { get; set; }
		public string CalculatorInputType { get; set; }
		public string CalculatorShortName { get; set; }
		public string CalculatorType { get; set; }
		public Guid SelectionListId { get; set; }
		public string UnitsList { get; set; }

		public bool CheckCalcId(string inId)
		{
			// For example, FamilyName "F", COName "C", InputName "I" and CalculatorName "K" give
			// "F.C.I.K". The comparison is exact and case-sensitive, and a null part concatenates
			// as empty.
			string id = FamilyName + "." + COName + "." + InputName + "." + CalculatorName;
			bool ret = false;
			if (inId == id)
			{
				ret = true;
			}
			return ret;
		}
	}
}
