/*
 * Loads escalation rate series for one project, or from the global table when the project id is
 * empty, and serves yearly rates and multi-year factors from them. Setting Escalations.ProjectId
 * triggers the load. Each row becomes an Escalation whose year columns fill a year-to-rate map
 * sorted by year, and the escalations are keyed by country and name. Rate lookups go through a
 * country's default escalation and fall back to the nearest stored year when a year has no rate.
 */
using System;
using System.Data;
using System.Collections.Generic;
using TPDotNetDll.Database;
using System.Linq;
using Serilog;


namespace EvroRix
{
	public class Escalation
	{
		public Guid Id
		{
			get { return m_id; }
			set { m_id = value; }
		}

		public string Name
		{
			get { return m_name; }
			set { m_name = value; }
		}

		public int CountryId
		{
			get { return m_countryId; }
			set { m_countryId = value; }
		}

		public int EconomicYear
		{
			get { return m_economicYear; }
			set { m_economicYear = value; }
		}

		public int UseAsDefault
		{
			get { return m_useAsDefault; }
			set { m_useAsDefault = value; }
		}

		public int ReadOnly
		{
			get { return m_readOnly; }
			set { m_readOnly = value; }
		}

		public int FiscalStart
		{
			get { return m_fiscalStart; }
			set { m_fiscalStart = value; }
		}

		public string Source
		{
			get { return m_source; }
			set { m_source = value; }
		}

		/// <summary>
		/// Year to rate, sorted by year, so First and Last give the earliest and latest stored
		/// years.
		/// </summary>
		public SortedDictionary<int, double> ValueDict
		{
			get { return m_valueDict; }
			set { m_valueDict = value; }
		}

		/// <summary>
		/// Uses the exact year when present and otherwise the nearest stored year via
		/// GetClosestValue; an empty map makes First throw.
		/// </summary>
		public double GetValue(int year)
		{
			if (m_valueDict.ContainsKey(year))
				return m_valueDict[year];
			else
				return GetClosestValue(year);
		}

		public double GetClosestValue(int year)
		{
			if (m_valueDict.ContainsKey(year))
				return m_valueDict[year];

			// Years outside the stored range clamp to the first or last rate.
			if (year < m_valueDict.First().Key)
				return m_valueDict.First().Value;

			if (year > m_valueDict.Last().Key)
				return m_valueDict.Last().Value;

			// iterate through the Escalation to find the two rates that straddle the ER year
			KeyValuePair<int, double> lower = new KeyValuePair<int, double>();
			KeyValuePair<int, double> upper = new KeyValuePair<int, double>();
			// Because keys ascend, the loop leaves lower at the last year below the target and
			// stops at the first year above it.
			foreach (var pair in m_valueDict)
			{
				if (pair.Key < year)
				{
					lower = pair;
				}
				else
				{
					upper = pair;
					break;
				}
			}

			int yearLoverER = lower.Key;
			int yearUpperER = upper.Key;
			// Ties go to the upper year: with rates at 2010 and 2014, year 2012 is 2 from each and
			// returns the 2014 rate, while 2011 returns the 2010 rate.
			if ((year - yearLoverER) < (yearUpperER - year))
			{
				return lower.Value;
			}
			else
			{
				return upper.Value;
			}

		}
		/// <summary>
		/// Compounds one plus each yearly rate over the years from the earlier year up to but not
		/// including the later one. With rates 0.02 for 2020 and 0.03 for 2021, going from 2020 to
		/// 2022 gives 1.02 × 1.03 = 1.0506. Going from 2022 back to 2020 gives 1 / 1.0506.
		/// </summary>
		public double GetFlateValue(int srcYear, int dstnYear)
		{
			double ecalFactor = 1;
			if (srcYear == dstnYear)
				return ecalFactor;

			if (srcYear < dstnYear)
			{
				for (int eco = srcYear; eco < dstnYear; eco++)
					ecalFactor *= (1 + GetValue(eco));
				return ecalFactor;
			}

			for (int eco = dstnYear; eco < srcYear; eco++)
				ecalFactor /= (1 + GetValue(eco));

			return ecalFactor;
		}

		private Guid m_id = Guid.Empty;
		private string m_name = "";

		private int m_countryId = 0;
		private int m_economicYear = 0;
		private int m_useAsDefault = 0;
		private int m_readOnly = 0;
		private int m_fiscalStart = 0;
		private string m_source = "";

		private SortedDictionary<int, double> m_valueDict = new SortedDictionary<int, double>();
	}

	public class Escalations
	{
		public Guid ProjectId
		{
			get { return m_projectId; }
			// Changing to a different project discards the loaded entries, so the new project's
			// escalations are loaded.
			set
			{
				if (value != m_projectId) m_escaltionDict.Clear();
				m_projectId = value;
				Initialize();
			}
		}
		public Escalations(Connections connections)
		{
			m_connections = connections;
		}

		private void Initialize()
		{
			// Loaded entries are kept, so setting the same project again does not reread the
			// table; an empty map, including after a failed load, triggers a new read.
			if (m_escaltionDict.Count > 0)
				return;

			try
			{
				string query = "";
				if (m_projectId != Guid.Empty)
					query = "SELECT * FROM Escalations WHERE ProjectId = '" + m_projectId.ToString() + "'";
				else
					query = "SELECT * FROM GlobalEscalations";

				DataTable dt = Recordset.ReadDataTable(m_connections.Connection, query);
				FillDictionary(dt);
			}
			catch (Exception ex)
			{
				// Any read or parse failure is logged and not rethrown; the map is emptied and the
				// project reset to empty, so lookups then find no default escalation and return
				// 0.0.
				Log.Error(ex, "Failed to load escalations");
				m_escaltionDict.Clear();
				m_projectId = Guid.Empty;
			}
		}

		private void FillDictionary(DataTable escalationsTable)
		{
			if (escalationsTable == null)
				return;

			foreach (DataRow row in escalationsTable.Rows)
			{
				Escalation escalation = new Escalation();

				// Columns other than the named ones are taken as year columns: the name with Year
				// removed must parse as an integer, so Year2015 becomes 2015, and the cell is read
				// as a double.
				foreach (DataColumn column in escalationsTable.Columns)
				{
					string colName = column.ColumnName;
					if (colName == "EscalationId")
						escalation.Id = new Guid(Convert.ToString(row[colName]));
					else if (colName == "Name")
						escalation.Name = Convert.ToString(row[colName]);
                    else if (colName == "EnglishName")
                    { }
					else if (colName == "CountryId")
						escalation.CountryId = Convert.ToInt16(row[colName]);
					else if (colName == "EconomicYear")
						escalation.EconomicYear = Convert.ToInt16(row[colName]);
					else if (colName == "UseAsDefault")
						escalation.UseAsDefault = Convert.ToInt16(row[colName]);
					else if (colName == "ReadOnly")
						escalation.ReadOnly = Convert.ToInt16(row[colName]);
					else if (colName == "FiscalStart")
						escalation.FiscalStart = Convert.ToInt16(row[colName]);
					else if (colName == "Source")
						escalation.Source = Convert.ToString(row[colName]);
					else if (colName == "ProjectId")
					{ }
					else
					{
						double rate = Convert.ToDouble(row[colName]);
						int year = Convert.ToInt32(colName.Replace("Year", ""));
						escalation.ValueDict.Add(year, rate);
					}
				}

				// A repeated (CountryId, Name) pair makes Add throw, which aborts the whole load
				// through the catch in Initialize.
				m_escaltionDict.Add(Tuple.Create<int, string>(escalation.CountryId, escalation.Name), escalation);
			}
		}

		/// <summary>
		/// Walks the map in key order, country then name, and returns the first escalation of the
		/// country marked as default, or null.
		/// </summary>
		public Escalation GetEscalation(int countryId)
		{
			foreach (var pair in m_escaltionDict)
			{
				if ((pair.Key.Item1 == countryId) && (pair.Value.UseAsDefault == 1))
				{
					return pair.Value;
				}
			}
			return null;
		}

		public double GetEscalationValue(int countryId, int year)
		{
			Escalation defaultEscalation = GetEscalation(countryId);
			if ((defaultEscalation != null) && (defaultEscalation.UseAsDefault == 1))
			{
				return defaultEscalation.GetValue(year);
			}
			// Countries without a default escalation get a rate of 0.0.
			return 0.0;
		}

		private Connections m_connections;
		// SortedDictionary: (countryId, name), escalation
		private SortedDictionary<Tuple<int, string>, Escalation> m_escaltionDict = new SortedDictionary<Tuple<int, string>, Escalation>();
		private Guid m_projectId = Guid.Empty;

	}
}
