/*
 * Loads every row of the Countries table once, when a Countries object is built, and turns each
 * row into a Country object. Each Country is indexed in three dictionaries, by code, by id and by
 * name, all sharing the same instances. Callers then read the list or look up one Country by code
 * or by id, and get null when it is missing.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TPDotNetDll.Database;

namespace EvroRix
{
    /// <summary>
    /// Holds one row of the Countries table; -1 and empty strings mark values that have not been
    /// set.
    /// </summary>
    public class Country
    {
        public Country()
        {

        }

        public int CountryId
        {
            get { return m_countryId; }
            set { m_countryId = value; }
        }

        public string CountryCode
        {
            get { return m_countryCode; }
            set { m_countryCode = value; }
        }

        public int MSCode
        {
            get { return m_msCode; }
            set { m_msCode = value; }
        }

        public string CurrencyCode
        {
            get { return m_currencyCode; }
            set { m_currencyCode = value; }
        }

        public string CountryName
        {
            get { return m_countryName; }
            set { m_countryName = value; }
        }

        public string CountryDisplayName
        {
            get { return m_countryDisplayName; }
            set { m_countryDisplayName = value; }
        }

        public string CurrencyName
        {
            get { return m_currencyName; }
            set { m_currencyName = value; }
        }

        public string CurrencySymbol
        {
            get { return m_currencySymbol; }
            set { m_currencySymbol = value; }
        }

        /// <summary>
        /// Anything that formats a Country as text shows its display name, not its code or id.
        /// </summary>
        public override string ToString()
        {
            return m_countryDisplayName;
        }
        

        private int m_countryId = -1;
        private string m_countryCode = "";
        private int m_msCode = -1;
        private string m_currencyCode = "";
        private string m_countryName = "";
        private string m_currencyName = "";
        private string m_currencySymbol = "";
        private string m_countryDisplayName = "";
    }

    public class Countries
    {

        public Countries(TPDotNetDll.Database.Connections connections)
        {
            SetDefaultValues(connections);
        }

        #region Methods private

        /// <summary>
        /// If the query returns no table, the dictionaries stay empty, so every lookup returns null
        /// and GetCountries returns an empty list.
        /// </summary>
        private void SetDefaultValues(TPDotNetDll.Database.Connections connections)
        {
            m_countryCodeDict.Clear();
            m_countryIdDict.Clear();
                      
            // Every row is read, because the dictionaries are the only place lookups find their
            // data.
            string cmdText = "SELECT * FROM Countries";

            /////
            //Populate the countries dictionarys
            /////
            DataTable countryDataTable;
            dynamic dbConnection = connections.Connection;
            countryDataTable = Recordset.ReadDataTable((object)dbConnection, cmdText);
            FillDictionaries(countryDataTable);
        }


        private void FillDictionaries(System.Data.DataTable countryDataTable)
        {
            if (countryDataTable == null)
            {
                return;
            }

            // The clears make a reload replace the contents rather than add to them, which would
            // throw on keys that already exist.
            m_countryCodeDict.Clear();
            m_countryIdDict.Clear();
            m_countryNameDict.Clear();

            ///
            ///Fill up the collections dictionary
            ///
            foreach (System.Data.DataRow datarow in countryDataTable.Rows)
            {
                Country country = new Country();
                // Convert.ToInt16 throws for values outside -32768 to 32767, so larger ids or MS
                // codes stop the whole load.
                country.CountryId = (System.Convert.ToInt16(datarow["CountryId"]));
                country.CountryCode = (System.Convert.ToString(datarow["CountryCode"]));
                country.MSCode = (System.Convert.ToInt16(datarow["MSCode"]));
                country.CurrencyCode = (System.Convert.ToString(datarow["CurrencyCode"]));
                country.CountryName = (System.Convert.ToString(datarow["CountryName"]));
                country.CountryDisplayName = (System.Convert.ToString(datarow["CountryDisplayName"]));
                country.CurrencyName = (System.Convert.ToString(datarow["CurrencyName"]));
                country.CurrencySymbol = (System.Convert.ToString(datarow["CurrencySymbol"]));

                // Dictionary.Add throws on a duplicate key, so two rows with the same code, id or
                // name make construction fail.
                m_countryCodeDict.Add(country.CountryCode, country);
                m_countryIdDict.Add(country.CountryId, country);
                m_countryNameDict.Add(country.CountryName, country);

            }
        }

        /// <summary>
        /// A new list is built on each call, so changing the list leaves the dictionaries
        /// untouched, but the Country objects in it are the shared ones. The order is the
        /// enumeration order of the id dictionary.
        /// </summary>
        public List<Country> GetCountries()
        {
            List<Country> countries = new List<Country>();
            foreach(KeyValuePair<int, Country> kvp in m_countryIdDict)
            {
                countries.Add(kvp.Value);
            }


            return countries;
        }

        /// <summary>
        /// Codes match exactly and case-sensitively, so "de" does not find "DE". A null code makes
        /// ContainsKey throw rather than return null.
        /// </summary>
        public Country GetCountry(string countryCode)
        {
            if (m_countryCodeDict.ContainsKey(countryCode))
            {
                return m_countryCodeDict[countryCode];
            }
            
            return null;
        }

        /// <summary>
        /// An unknown id, such as the default -1, returns null.
        /// </summary>
        public Country GetCountry(int countryId)
        {
            if (m_countryIdDict.ContainsKey(countryId))
            {
                return m_countryIdDict[countryId];
            }

            return null;
        }
        #endregion

        #region Variable declarations private
        private Dictionary<string, Country> m_countryCodeDict = new Dictionary<string, Country>(); //Country code dict (key)
        private Dictionary<int, Country> m_countryIdDict = new Dictionary<int, Country>(); //CountryId dict (key)
        private Dictionary<string, Country> m_countryNameDict = new Dictionary<string, Country>(); //Country name dict (key)
        #endregion
    }

}
