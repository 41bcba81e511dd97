/*
 * Shared, mutable static column labels for mapping tables, plus a helper that appends a unit in
 * parentheses; calling UpdateMappingNames rewrites the mapping labels for every later reader.
 */
namespace TrueBOE.Model
{
	public partial class NameDefinition
	{
		public static string ID = "ID";
		public static string Name = "Name";
		public static string Item = "Item";
		public static string SummaryofMapping = "Summary of Mapping";
		public static string MappingItem = "Mapping Item";
		public static string MappingItemID = "Mapping ID";
		public static string MappingItemName = "Mapping Name";

		/// <summary>
		/// For example, ("Length", "m") gives "Length (m)".
		/// </summary>
		public static string GetItemWithUnit(string itemName, string unit)
		{
			return itemName + " (" + unit + ")";
		}

		public static void UpdateMappingNames(string mappingName)
		{
			MappingItemID = "Mapping ID";
			MappingItemName = "Mapping Name";
			// Only an empty string restores the defaults; a null name takes the else branch.
			// "Zone" gives "Summary of Zone" and "Zone".
			if (mappingName == string.Empty)
			{
				SummaryofMapping = "Summary of Mapping";
				MappingItem = "Mapping Item";
			}
			else
			{
				SummaryofMapping = "Summary of " + mappingName;
				MappingItem = mappingName;
			}
		}
	}
}
