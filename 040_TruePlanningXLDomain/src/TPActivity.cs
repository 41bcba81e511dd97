/*
 * Named activity holding its resources; the constructor creates ResList empty.
 */
using System.Collections.Generic;

namespace TruePlanningXLDomain
{
	public class TPActivity
	{
		public string Name { get; set; }

		public List<TPResource> ResList { get; set; }

		public TPActivity()
		{
			ResList = new List<TPResource>();
		}
	}
}
