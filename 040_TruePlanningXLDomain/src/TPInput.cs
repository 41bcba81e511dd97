/*
 * Plain record for one named input: order, display and internal names, value and unit.
 */
namespace TruePlanningXLDomain
{
	public class TPInput
	{
		public int Order { get; set; }
		public string Name { get; set; }
		public string InternalName { get; set; }
		public string Value { get; set; }
		public string Unit { get; set; }
	}
}
