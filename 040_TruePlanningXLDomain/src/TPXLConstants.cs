/*
 * Groups fixed strings: a unit suffix, input-type names, and captions for activity, resource,
 * cost, labor, date, phase and calculator columns.
 */
namespace TruePlanningXLDomain
{
	public class TPXLConstants
	{
		/// <summary>
		/// This value and InputTemporalDecoration both begin with a separator, a dot or a
		/// space-dash, which suits appending them to another name.
		/// </summary>
		public const string UnitsStr = ".Unit";
		public const string InputTemporalDecoration = " - Temporal";
		public const string InputTypeTemporal = "Temporal";
		public const string InputTypeInput = "Input";
		/// <summary>
		/// The text equals InputTypeTemporal, a space, then InputTypeInput.
		/// </summary>
		public const string InputTypeTemporalInput = "Temporal Input";
		public const string InputTypeMetric = "Metric";
		public const string InputTypeUnit = "Unit";
		public const string ActivityHeader = "Activities";
		public const string ResourceHeader = "Resources";
		public const string EstimatedCost = "Estimated Cost";
		public const string LaborReq = "Labor Requirement";
		public const string StartDate = "Start Date";
		public const string EndDate = "End Date";
		public const string CalcStartDate = "Calculated Start Date";
		public const string CalcEndDate = "Calculated End Date";
		public const string Phase = "Phase";
		public const string ResType = "Resource Type";
		public const string ActivityNameHeader = "Activity Name";
		public const string CalculatorType = "Calculator";
	}
}
