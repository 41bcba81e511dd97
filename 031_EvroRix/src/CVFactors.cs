/*
 * Caches cost factors per country and economic year, loaded from a project-specific table when a
 * project id is set or from a global table when it is empty, and answers lookups by country and
 * year. Setting ProjectId runs Initialize, which queries the database and, through FillDictionary,
 * groups the rows into per-country lists sorted by year. While the cache holds entries, setting
 * the same project again does not query again. GetCVFactor then returns the exact year, the
 * nearest stored year or the edge value, and returns 1 when a country has no factors.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Windows.Forms;

namespace EvroRix
{
    public class CVFactor
    {
        private int m_countryId = 0;
        private int m_economicYear = 0;
        private double m_cvFactor = 0;
        
        public int CountryId { get { return m_countryId; } set { m_countryId = value; } }
        public int EconomicYear { get { return m_economicYear; } set { m_economicYear = value; } }
        public double CV { get { return m_cvFactor; } set { m_cvFactor = value; } }
    }

    public class CVFactors
    {
        private TPDotNetDll.Database.Connections m_connections;
        /// <summary>
        /// Maps a country id to that country's factors in ascending economic year; an empty
        /// dictionary means nothing is loaded, which lets Initialize query again.
        /// </summary>
        private Dictionary<int, List<CVFactor>> m_cvFactorDict = new Dictionary<int, List<CVFactor>>();
        private Guid m_projectId = Guid.Empty;

        /// <summary>
        /// Setting the project triggers a load. Changing to a different project discards the
        /// cached factors, so the new project's factors are loaded.
        /// </summary>
        public Guid ProjectId { get { return m_projectId; } set { if (value != m_projectId) m_cvFactorDict.Clear(); m_projectId = value; Initialize(); } }

        /// <summary>
        /// Nothing is loaded here; until ProjectId is set, every GetCVFactor call returns 1.
        /// </summary>
        public CVFactors(TPDotNetDll.Database.Connections connections)
        {
            m_connections = connections;
        }

        private void Initialize()
        {
            // Returning early stops repeated sets of the same project from re-reading the table; a
            // load that produced no rows leaves the cache empty, so the next set queries again.
            if (m_cvFactorDict.Count > 0)
                return;
            try
            {
                string sqlString = "";
                if (m_projectId != Guid.Empty)
                {
                    sqlString = "SELECT * FROM CVFactors WHERE ProjectId = '" + m_projectId.ToString() + "'";
                }
                else
                {
                    sqlString = "SELECT * FROM GlobalCVFactors";
                }
                DataTable cvFactorsTable = TPDotNetDll.Database.Recordset.ReadDataTable(m_connections.Connection, sqlString);
                FillDictionary(cvFactorsTable);
            }
            catch
            {
                // Any failure while reading or filling leaves no factors and an empty project id,
                // so lookups return 1 until ProjectId is set again.
                m_cvFactorDict.Clear();
                m_projectId = Guid.Empty;
            }
        }

        private void FillDictionary(DataTable cvFactorsTable)
        {
            if (cvFactorsTable == null)
                return;

            //Create data table for each country, ordered by economic year
            IEnumerable<DataTable> tables = cvFactorsTable.AsEnumerable()
                .GroupBy(r => r.Field<Int32>("CountryId"))
                .Select(g => g.OrderBy(t => t.Field<Int32>("EconomicYear")).CopyToDataTable());

            foreach (DataTable table in tables)
            {
                List<CVFactor> cvFactors = new List<CVFactor>();
                foreach (DataRow row in table.Rows)
				{
                    CVFactor cvFactor = new CVFactor();
                    cvFactor.CountryId = Convert.ToInt16(row["CountryId"]);
                    cvFactor.EconomicYear = Convert.ToInt16(row["EconomicYear"]);
                    cvFactor.CV = Convert.ToDouble(row["CVFactor"]);
                    cvFactors.Add(cvFactor);
                }
                // Each group holds at least one row, so the first element exists and gives the
                // key; keys are distinct because the rows were grouped by country.
                m_cvFactorDict.Add(cvFactors[0].CountryId, cvFactors);
            }
        }

        private List<CVFactor> GetCVFactors(int countryId)
		{
            if (!m_cvFactorDict.ContainsKey(countryId))
                return new List<CVFactor>();
            return m_cvFactorDict[countryId];
        }

        /// <summary>
        /// Example with stored 2010 → 0.9 and 2015 → 1.1: year 2005 gives 0.9 and 2020 gives 1.1.
        /// Year 2015 gives 1.1. Year 2012 is 2 from 2010 and 3 from 2015, so it gives 0.9, and 2013
        /// gives 1.1. No interpolation takes place.
        /// </summary>
        public double GetCVFactor(int countryId, int year)
        {
            List<CVFactor> countryCVFactors = GetCVFactors(countryId);
            if (countryCVFactors.Count == 0)
                return 1;

            if (year < countryCVFactors.First().EconomicYear)
                return countryCVFactors.First().CV;
            if (year > countryCVFactors.Last().EconomicYear)
                return countryCVFactors.Last().CV;

            // Both are overwritten before use: after the edge checks, the year lies strictly
            // between the first and last stored years, so the loop meets one earlier year and one
            // later year.
            CVFactor left = new CVFactor();
            CVFactor right = new CVFactor();
            foreach (CVFactor cvFactor in countryCVFactors)
            {
                if (cvFactor.EconomicYear == year)
                    return cvFactor.CV;
                else if (cvFactor.EconomicYear < year)
                {
                    left.CV = cvFactor.CV;
                    left.EconomicYear = cvFactor.EconomicYear;
                }
                else
                {
                    right.CV = cvFactor.CV;
                    right.EconomicYear = cvFactor.EconomicYear;
                    break;
                }
            }

            //choose the closest year, taking the earlier one on a tie
            if (year - left.EconomicYear <= right.EconomicYear - year)
                return left.CV;
            return right.CV;
        }
    }
}
