/*
 * Reads every row of the CostObjectOutputDefinitions table once, at construction, and keeps only
 * the rows whose CostObjectDefinitionId is known to the passed CostObjectDefinitions. Each kept
 * row is indexed three ways: by its own id, by the pair of definition id and short name, and by
 * display name. The lookup methods then answer from these in-memory dictionaries without going
 * back to the database. They return null or an empty list when nothing matches.
 */
using System;
using System.Collections.Generic;
using TPDotNetDll.Database;
using System.Data;
using System.Linq;

namespace EvroRix
{

	/// <summary>
	/// One row of the table; a property stays at its type default (null for strings, 0 for numbers)
	/// when its column is absent or the cell is DBNull.
	/// </summary>
	public class CostObjectOutputDefinition
	{
		public CostObjectOutputDefinition()
		{
		}
		public string CostObjectOutputDefinitionId { get; set; }
		public string CostObjectDefinitionId { get; set; }
		public int DisplayOrder { get; set; }
		/// <summary>
		/// Filled through Convert.ToInt32 like the other long flags, so a stored value outside the
		/// int range fails the load even though the property is a long.
		/// </summary>
		public long IsTemporal { get; set; }
		public long IsVector { get; set; }
		public int Type { get; set; }
		public long IsSeparator { get; set; }
		public string ShortName { get; set; }
		public string Units { get; set; }
		public int Decimals { get; set; }
		public string DefaultValue { get; set; }
		public string SpreadType { get; set; }
		public long Yearly { get; set; }
		public string Name { get; set; }
		public string Description { get; set; }
		public long IsVisible { get; set; }
		public string DisplayName { get; set; }
		public string DisplayDescription { get; set; }
		public string SelectionListId { get; set; }
	}

	public class CostObjectOutputDefinitions
	{
		/// <summary>
		/// Primary index by CostObjectOutputDefinitionId; Add throws on a repeated id, so ids must
		/// be unique among the kept rows.
		/// </summary>
		private Dictionary<string, CostObjectOutputDefinition> _coOutputDefDict = new Dictionary<string, CostObjectOutputDefinition>();
		/// <summary>
		/// Keyed by (CostObjectDefinitionId, ShortName); Tuple compares its items by value, so a
		/// fresh tuple with equal strings finds the entry, and one short name may repeat under
		/// different definitions.
		/// </summary>
		private Dictionary<Tuple<string, string>, CostObjectOutputDefinition> _coDefOutputShortNameToCoOutputDefDict = new Dictionary<Tuple<string,string>,CostObjectOutputDefinition>();
		/// <summary>
		/// Display name to the ids of the definitions sharing it, in table row order.
		/// </summary>
		private Dictionary<string, List<string>> _coOutputDefDisplayNameToIdsDict = new Dictionary<string, List<string>>();

		public CostObjectOutputDefinitions(Connections connections, CostObjectDefinitions costObjectDefinitions)
		{
			SetDefaultValues(connections, costObjectDefinitions);
		}

		private void Clear()
		{
			_coOutputDefDict.Clear();
			_coDefOutputShortNameToCoOutputDefDict.Clear();
			_coOutputDefDisplayNameToIdsDict.Clear();
		}

		private void SetDefaultValues(Connections connections, CostObjectDefinitions costObjectDefinitions)
		{
			// Empties all three indexes so they hold only rows from this read.
			Clear();

			string queryString = "SELECT * FROM CostObjectOutputDefinitions";

			DataTable dt = Recordset.ReadDataTable(connections.Connection, queryString);
			FillCostObjectOutputDefinitions(dt, costObjectDefinitions);
		}

		private void FillCostObjectOutputDefinitions(DataTable dt, CostObjectDefinitions costObjectDefinitions)
		{
			// A null table leaves every index empty, so every lookup returns null or an empty
			// list.
			if (dt == null)  return;

			foreach (DataRow dr in dt.Rows)
			{
				CostObjectOutputDefinition coOutputDef = new CostObjectOutputDefinition();
				// Columns are matched by exact name; a column with no branch below is ignored, and
				// a DBNull cell leaves the property at its default.
				foreach (DataColumn dc in dt.Columns)
				{
					if ((dr[dc] != DBNull.Value))
					{
						if ((dc.ColumnName == "CostObjectOutputDefinitionId"))
						{
							coOutputDef.CostObjectOutputDefinitionId = (dr[dc]).ToString();
						}
						else if ((dc.ColumnName == "CostObjectDefinitionId"))
						{
							coOutputDef.CostObjectDefinitionId = (dr[dc]).ToString();
						}
						else if ((dc.ColumnName == "DisplayOrder"))
						{
							// Integer columns go through their text form parsed with the invariant
							// culture, so a cell holding 3 becomes 3, while text such as 1.5
							// throws FormatException and ends the load.
							coOutputDef.DisplayOrder = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
						}
						else if ((dc.ColumnName == "IsTemporal"))
						{
							coOutputDef.IsTemporal = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
						}
						else if ((dc.ColumnName == "IsVector"))
						{
							coOutputDef.IsVector = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
						}
						else if ((dc.ColumnName == "Type"))
						{
							coOutputDef.Type = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
						}
						else if ((dc.ColumnName == "IsSeparator"))
						{
							coOutputDef.IsSeparator = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
						}
						else if ((dc.ColumnName == "ShortName"))
						{
							coOutputDef.ShortName = (dr[dc]).ToString();
						}
						else if ((dc.ColumnName == "Units"))
						{
							coOutputDef.Units = (dr[dc]).ToString();
						}
						else if ((dc.ColumnName == "Decimals"))
						{
							coOutputDef.Decimals = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
						}
						else if ((dc.ColumnName == "DefaultValue"))
						{
							coOutputDef.DefaultValue = (dr[dc]).ToString();
						}
						else if ((dc.ColumnName == "SpreadType"))
						{
							coOutputDef.SpreadType = (dr[dc]).ToString();
						}
						else if ((dc.ColumnName == "Yearly"))
						{
							coOutputDef.Yearly = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
						}
						else if ((dc.ColumnName == "Name"))
						{
							coOutputDef.Name = (dr[dc]).ToString();
						}
						else if ((dc.ColumnName == "Description"))
						{
							coOutputDef.Description = (dr[dc]).ToString();
						}
						else if ((dc.ColumnName == "IsVisible"))
						{
							coOutputDef.IsVisible = Convert.ToInt32(dr[dc].ToString(), System.Globalization.CultureInfo.InvariantCulture);
						}
						else if ((dc.ColumnName == "DisplayName"))
						{
							coOutputDef.DisplayName = (dr[dc]).ToString();
						}
						else if ((dc.ColumnName == "DisplayDescription"))
						{
							coOutputDef.DisplayDescription = (dr[dc]).ToString();
						}
						else if ((dc.ColumnName == "SelectionListId"))
						{
							coOutputDef.SelectionListId = (dr[dc]).ToString();
						}
					}
				}

				// Rows whose definition id is unknown to costObjectDefinitions are dropped and
				// never reach any index.
				if (costObjectDefinitions.GetCostObjectDefinition(coOutputDef.CostObjectDefinitionId) != null)
				{
					// A kept row whose id is null or repeats an earlier one makes Add throw and
					// ends the load.
					_coOutputDefDict.Add(coOutputDef.CostObjectOutputDefinitionId, coOutputDef);

					var tupleKey2 = new Tuple<string, string>(coOutputDef.CostObjectDefinitionId, coOutputDef.ShortName);
					_coDefOutputShortNameToCoOutputDefDict.Add(tupleKey2, coOutputDef);

					// A row with a null DisplayName is not indexed by display name.
					if (coOutputDef.DisplayName != null && _coOutputDefDisplayNameToIdsDict.ContainsKey(coOutputDef.DisplayName))
					{
						// Appends to the list of an existing display name; two rows both named
						// Cost give one entry holding both ids.
						_coOutputDefDisplayNameToIdsDict[coOutputDef.DisplayName].Add(coOutputDef.CostObjectOutputDefinitionId);
					}
					else if (coOutputDef.DisplayName != null)
					{
						List<string> lstStrId = new List<string>();
						lstStrId.Add(coOutputDef.CostObjectOutputDefinitionId);
						_coOutputDefDisplayNameToIdsDict.Add(coOutputDef.DisplayName, lstStrId);
					}
				}
			}
		}

		/// <summary>
		/// Scans every kept definition instead of using the display-name index, so the result order
		/// follows dictionary enumeration; passing null matches definitions whose DisplayName was
		/// null in the table.
		/// </summary>
		public List<CostObjectOutputDefinition> GetCostObjectOutputDefinitions(string displayName)
		{
			List<CostObjectOutputDefinition> lstCODefs = new List<CostObjectOutputDefinition>();

			// The query is lazy and is evaluated against the dictionary each time it is
			// enumerated; the Any check only decides whether to copy.
			var valuesMatching = from x in _coOutputDefDict where x.Value.DisplayName == displayName select x;
			if (valuesMatching.Any())
			{
				foreach (var kvLists in valuesMatching)
				{
					lstCODefs.Add(kvLists.Value);
				}
			}

			return lstCODefs;
		}

		/// <summary>
		/// Returns null for an id that was never loaded or was dropped by the definition filter; a
		/// null id makes ContainsKey throw.
		/// </summary>
		public CostObjectOutputDefinition GetCostObjectOutputDefinition(string coOutputDefId)
		{
			if (_coOutputDefDict.ContainsKey(coOutputDefId))
			{
				return _coOutputDefDict[coOutputDefId];
			}
			return null;
		}

		/// <summary>
		/// A null definition id or short name is allowed in the tuple and matches only a row that
		/// stored null in that part.
		/// </summary>
		public CostObjectOutputDefinition GetCostObjectOutputDefinition(string coDefinitionId, string coOutputShortName)
		{
			var tupleKey2 = new Tuple<string, string>(coDefinitionId, coOutputShortName);
			if (_coDefOutputShortNameToCoOutputDefDict.ContainsKey(tupleKey2))
			{
				return _coDefOutputShortNameToCoOutputDefDict[tupleKey2];
			}
			return null;
		}
	}
}
