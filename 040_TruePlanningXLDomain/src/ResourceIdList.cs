/*
 * Holds string keys for resource lookups. Each constant's value is identical to its identifier, so
 * a key reads the same in code as in any table it indexes.
 */
namespace TruePlanningXLDomain
{
	public class ResourceIdList
	{
		/// <summary>
		/// XLHeader_ keys come first. Changing a value's text changes the key itself, so the value
		/// must stay equal to the identifier to keep that one-to-one naming.
		/// </summary>
		public const string XLHeader_CostObjectType = "XLHeader_CostObjectType";
		public const string XLHeader_Order = "XLHeader_Order";
		public const string XLHeader_Level = "XLHeader_Level";
		public const string XLHeader_COName = "XLHeader_COName";
		public const string XLHeader_WorksheetSetName = "XLHeader_WorksheetSetName";
		/// <summary>
		/// Err_ keys follow. Like every constant here, each value is unique, so no two identifiers
		/// resolve to the same resource id.
		/// </summary>
		public const string Err_ResourceValueNotFound = "Err_ResourceValueNotFound";
		public const string Err_RequiredInputColumnsNotFound = "Err_RequiredInputColumnsNotFound";
		public const string Err_NoCalibrationHeaders = "Err_NoCalibrationHeaders";
		public const string Err_TruePlanningObjectNotInstantiated = "Err_TruePlanningObjectNotInstantiated";
		public const string Err_NoInstalledVersionOfTP = "Err_NoInstalledVersionOfTP";
		public const string Err_NotEnoughDataToOpenSheet = "Err_NotEnoughDataToOpenSheet";
		public const string Err_TruePlanningProjectNotOpen = "Err_TruePlanningProjectNotOpen";
		public const string Err_SetupCalibrationInPreferences = "Err_SetupCalibrationInPreferences";
		public const string Err_Calibration_CalibrationInputNotSelected = "Err_Calibration_CalibrationInputNotSelected";
		public const string Err_Calibration_CalibrationMetricNotSelected = "Err_Calibration_CalibrationMetricNotSelected";
		public const string Err_ProjectFromOlderVersionUseSaveAs = "Err_ProjectFromOlderVersionUseSaveAs";
		public const string Err_PbsStructureMismatch = "Err_PbsStructureMismatch";
		public const string Err_NoSelectedInpMet = "Err_NoSelectedInpMet";
		public const string Err_CalculatorValidationFailed = "Err_CalculatorValidationFailed";

		/// <summary>
		/// The Question_ key sits alone, and the Calc_ and CO_ groups follow. Grouping is by prefix
		/// only, and nothing in this class ties a key to a particular caller.
		/// </summary>
		public const string Question_UpdateSheet = "Question_UpdateSheet";

		public const string Calc_Detail_Detail = "Calc_Detail_Detail";
		public const string Calc_Detail_Precision = "Calc_Detail_Precision";

		public const string CO_SystemFolder = "CO_SystemFolder";
		public const string CO_Assembly = "CO_Assembly";
	}
}
