/*
 * Nested enumeration naming the levels a case input targets.
 */
namespace WeldeMex.Aceit.AceEngine
{
	public partial class CaseInputs
	{
		public enum TargetType
		{
			Total,
			CostInterp,
			Yearly,
			Monthly,
			Category,
			Risk
		}
	}
}
