/*
 * Cost object record with order, level and names, holding its own input and metric lists; the
 * constructor creates both lists empty.
 */
using System.Collections.Generic;

namespace TruePlanningXLDomain
{
	public class TPCostObject
	{
		public int Order { get; set; }
		public int Level { get; set; }
		public string Name { get; set; }
		public string DefinitionName { get; set; }
		public List<TPInput> myInputs { get; set; }
		public List<TPMetric> myMetrics { get; set; }

		public TPCostObject()
		{
			myInputs = new List<TPInput>();
			myMetrics = new List<TPMetric>();
		}
	}
}
