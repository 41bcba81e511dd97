/*
 * Nested enumeration naming the case's properties, Title through Configuration.
 */
namespace WeldeMex.Aceit.AceEngine
{
	public partial class CaseInputs
	{
		public enum PropertyEnum
		{
			Title,
			Description,
			RiskEnabled,
			RiskIterations,
			GroupActivation,
			UserLock,
			Configuration
		}
	}
}
