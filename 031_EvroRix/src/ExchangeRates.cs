/*
 * Returns the exchange rate for a country and year from rates grouped by country and ordered by
 * year. A year before or after a country's range takes its end rate, and a year between stored
 * years takes the nearest one. A country with no rates gets 1.0.
 */
using System;
using System.Data;
using System.Collections.Generic;
using TPDotNetDll.Database;
using System.Linq;
using Serilog;


namespace EvroRix
{
	public class ExchangeRate
	{
		public int CountryId
		{
			get { return m_countryId; }
			set { m_countryId = value; }
		}

		public int EconomicYear
		{
			get { return m_economicYear; }
			set { m_economicYear= value; }
		}

		public double ER
		{
			get { return m_excahngeRate; }
			set { m_excahngeRate = value; }
		}

		private int m_countryId = 0;
		private int m_economicYear = 0;
		private double m_excahngeRate = 0.0;
	}

	/// <summary>
	/// Loads exchange rates for the project set in ProjectId, or the global table when the id is
	/// empty; changing to a different project discards the loaded rates.
	/// </summary>
	public class ExchangeRates
	{
		public Guid ProjectId
		{
			get { return m_projectId; }
			set
			{
				if (value != m_projectId) m_exchangeRateDict.Clear();
				m_projectId = value;
				Initialize();
			}
		}
		public ExchangeRates(Connections connections)
		{
			m_connections = connections;
		}

		private void Initialize()
		{
			// Loaded rates are kept; only an empty map triggers a read.
			if (m_exchangeRateDict.Count > 0)
				return;

			try
			{
				string query = "";
				if (m_projectId != Guid.Empty)
					query = "SELECT * FROM ExchangeRates WHERE ProjectId = '" + m_projectId.ToString() + "'";
				else
					query = "SELECT * FROM GlobalExchangeRates";

				DataTable dt = Recordset.ReadDataTable(m_connections.Connection, query);
				FillDictionary(dt);
			}
			catch
			{
				// On failure the map is emptied and the project id reset before the exception
				// propagates to whoever set ProjectId.
				m_exchangeRateDict.Clear();
				m_projectId = Guid.Empty;
				throw;
			}
		}

		private void FillDictionary(DataTable exchangeRatesTable)
		{
			if (exchangeRatesTable == null)
				return;

			// Field<int> requires CountryId and EconomicYear to hold int values; each country's
			// rows are sorted by year and copied into a table of their own.
			DataTable[] countryTables = exchangeRatesTable.AsEnumerable()
				.GroupBy(r => r.Field<int>("CountryId"))
				.Select(g => g.OrderBy(t => t.Field<int>("EconomicYear")).CopyToDataTable()).ToArray();

			foreach (DataTable countryTable in countryTables)
			{
				List<ExchangeRate> exchangeRates = new List<ExchangeRate>();
				foreach (DataRow row in countryTable.Rows)
				{
					ExchangeRate exchangeRate = new ExchangeRate();
					exchangeRate.CountryId = Convert.ToInt16(row["CountryId"]);
					exchangeRate.EconomicYear = Convert.ToInt16(row["EconomicYear"]);
					exchangeRate.ER = Convert.ToDouble(row["ExchangeRate"]);
					exchangeRates.Add(exchangeRate);
				}
				// Keyed by the first row's country, which every row of the group shares.
				m_exchangeRateDict.Add(exchangeRates[0].CountryId, exchangeRates);

			}
		}

		private List<ExchangeRate> GetExchangeRates(int countryId)
		{
			if (!m_exchangeRateDict.ContainsKey(countryId))
				return new List<ExchangeRate>();

			return m_exchangeRateDict[countryId];
		}

		public double GetExchangeRate(int countryId, int year)
		{
			List<ExchangeRate> exchangeRates = GetExchangeRates(countryId);
			// A country with no rates converts at 1.0.
			if (exchangeRates.Count == 0)
				return 1.0;

			// Years outside the stored range clamp to the first or last rate.
			if (year < exchangeRates.First().EconomicYear)
				return exchangeRates.First().ER;

			if (year > exchangeRates.Last().EconomicYear)
				return exchangeRates.Last().ER;

			// iterate over exchange rates
			ExchangeRate lowerER = new ExchangeRate();
			ExchangeRate upperER = new ExchangeRate();
			foreach (ExchangeRate er in exchangeRates)
			{
				if (er.EconomicYear == year)
					return er.ER;

				if (er.EconomicYear < year)
				{
					lowerER.ER = er.ER;
					lowerER.EconomicYear = er.EconomicYear;
				}
				else
				{
					upperER.ER = er.ER;
					upperER.EconomicYear = er.EconomicYear;
					break;
				}
			}

			int yearLoverER = lowerER.EconomicYear;
			int yearUpperER = upperER.EconomicYear;
			// Ties go to the lower year: with rates at 2010 and 2014, year 2012 returns the 2010
			// rate and 2013 returns the 2014 rate.
			if ((year - yearLoverER) <= (yearUpperER - year))
			{
				return lowerER.ER;
			}
			else
			{
				return upperER.ER;
			}
		}

		private Connections m_connections;
		// Dictionary: CountryId, ExchangeRates
		private Dictionary<int, List<ExchangeRate>> m_exchangeRateDict = new Dictionary<int, List<ExchangeRate>>();
		private Guid m_projectId = Guid.Empty;
	}
}
