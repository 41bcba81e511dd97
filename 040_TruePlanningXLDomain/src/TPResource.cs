/*
 * Resource record carrying only a name; TPActivity lists these.
 */
namespace TruePlanningXLDomain
{
	public class TPResource
	{
		public string Name { get; set; }
	}
}
