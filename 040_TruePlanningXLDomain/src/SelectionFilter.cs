/*
 * Property bag describing one selection entry, identified by two Guids and typed by the nested
 * SelectionType enum.
 */
using System;

namespace TruePlanningXLDomain
{
	public class SelectionFilter
	{
		public Guid DISelectionId { get; set; }
		public Guid SelectionListId { get; set; }
		public SelectionType ItemType { get; set; }
		public string COName { get; set; }
		public string InputName { get; set; }
		public string ShortName { get; set; }
		public string DispName { get; set; }
		public string SelectionValue { get; set; }
		/// <summary>
		/// Only two underlying values exist, 0 and 1; the other names are aliases, so Item ==
		/// CalcInput is true.
		/// </summary>
		public enum SelectionType
		{
			Selection = 0,
			Calculator = 1,
			SelectionOverline = Selection,
			SelectionItem = Calculator,
			Item = Calculator,
			CalcInput = Calculator
		}
	}
}
