/*
 * Plain record for one metric, with the same fields as TPInput.
 */
namespace TruePlanningXLDomain
{
	public class TPMetric
	{
		public int Order { get; set; }
		public string Name { get; set; }
		public string InternalName { get; set; }
		public string Value { get; set; }
		public string Unit { get; set; }
	}
}
