using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TPDotNetDll.Database;

namespace EvroRix
{
    /// <summary>
    /// This DataUnitConversions class is to handle DataUnitConversion.
    /// <para>The DataUnitConversion is as follows</para>
    /// <para>1. value has a unitString but no unit symbol, user see value contains number only, and unit symbols in seperate column</para>
    /// <para>2. value has a unitString and unit symbol, user see value contains unitString and unit symbol both.</para>
    /// </summary>
    public class DataUnitConversions
    {
        #region Data Members
        // key = valuetype, Value = list of conversions
        private Dictionary<int, List<DataUnitConversion>> m_dataUnitConversionsDict = new Dictionary<int, List<DataUnitConversion>>();
        #endregion

        #region Constructor
        public DataUnitConversions(Connections connections)
        {
            SetDefaultValues(connections);
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Read all the DataUnitConversions from the DataUnitConversions table, create the DataUnitConversion object for each unitstring.
        /// </summary>
        /// <param name="connections"></param>
        private void SetDefaultValues(Connections connections)
        {
            m_dataUnitConversionsDict.Clear();
            try
            {
                string strSql = "SELECT * FROM DataUnitConversions";
                // The table is read in full once at construction; later changes to it are not seen
                // until a new instance is made.
                DataTable dt = Recordset.ReadDataTable(connections.Connection, strSql);
                FillDictionary(dt);
            }
            catch
            {
                // Any read or parse failure leaves the dictionary empty instead of partly filled,
                // and empty is what the public methods treat as "nothing loaded".
                m_dataUnitConversionsDict.Clear();
            }
        }

        private void FillDictionary(DataTable dataUnitConversionsTable)
        {
            // A null table leaves the dictionary empty, with the same effect as a failed load.
            if (dataUnitConversionsTable == null) return;
            // Rows are grouped by value type and each group is sorted by language then OrderNum,
            // so later lookups return units in that display order without re-sorting.
            var myQuery = from r in dataUnitConversionsTable.AsEnumerable()
                          group r by r.Field<int>("Type") into g
                          select g.OrderBy(l => l.Field<int>("SoftwareLanguageId")).ThenBy(t => t.Field<int>("OrderNum")).CopyToDataTable();

            foreach (DataTable dt in myQuery)
            {
                List<DataUnitConversion> dataUnitConversions = new List<DataUnitConversion>();

                foreach (DataRow dr in dt.Rows)
                {
                    DataUnitConversion dataUnitConversion = new DataUnitConversion();
                    // The Int16 conversions throw OverflowException for values outside -32768 to
                    // 32767, and DBNull in these columns also throws; either aborts the whole load
                    // through the catch in SetDefaultValues.
                    dataUnitConversion.Type = Convert.ToInt16(dr["Type"]);
                    dataUnitConversion.OrderNum = Convert.ToInt16(dr["OrderNum"]);
                    dataUnitConversion.IsDefault = Convert.ToBoolean(dr["IsDefault"]);
                    dataUnitConversion.DataUnit = Convert.ToString(dr["DataUnit"]);
                    dataUnitConversion.DisplayDataUnit = Convert.ToString(dr["DisplayDataUnit"]);
                    dataUnitConversion.CVFactor = Convert.ToDouble(dr["CVFactor"]);
                    dataUnitConversion.ConvertFromShown = Convert.ToString(dr["ConvertFromShown"]);
                    dataUnitConversion.Measurement = Convert.ToString(dr["Measurement"]);
                    dataUnitConversion.SoftwareLanguageId = Convert.ToInt16(dr["SoftwareLanguageId"]);

                    dataUnitConversions.Add(dataUnitConversion);
                }

                // Every group has at least one row, so index 0 exists; a type appears once as a
                // key, so Add cannot meet a duplicate.
                m_dataUnitConversionsDict.Add(dataUnitConversions[0].Type, dataUnitConversions);
            }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// This function returns a list of DataUnitConversion for the value type
        /// </summary>
        /// <param name="valueType"></param>
        /// <param name="softwareLanguageId"></param>
        /// <returns></returns>
        public List<DataUnitConversion> GetDataUnitConversions(int valueType, int softwareLanguageId)
        {
            // Unknown value types yield an empty list rather than throwing, so callers can loop
            // over the result directly.
            if (!m_dataUnitConversionsDict.ContainsKey(valueType))
            {
                return new List<DataUnitConversion>();
            }

            return m_dataUnitConversionsDict[valueType].Where(x => x.SoftwareLanguageId == softwareLanguageId).ToList();
        }

        /// <summary>
        /// This function checks the unitString to select which conversion is used and returns a DataUnitConversion for it if found, otherwise null.
        /// </summary>
        /// <param name="unitString"></param>
        /// <param name="valueType"></param>
        /// <param name="softwareLanguageId"></param>
        /// <returns></returns>
        public DataUnitConversion GetDataUnitConversion(string unitString, int valueType, int softwareLanguageId)
        {
            foreach(var c in GetDataUnitConversions(valueType, softwareLanguageId))
            {
                // Matching ignores case, so "KG" finds a stored "kg"; the first match in load
                // order wins.
                if(string.Compare(c.DataUnit,unitString,true) == 0)
                {
                    return c;
                }
            }

            return null;
        }

        /// <summary>
        /// Validates the column unit conversion object. This function returns following values of DataTypeValidationErrorCode type.
        /// 1. ObjectIsNull: if no conversions are loaded, columnInfo is null or UnitConversion object is null
        /// 2. InvalidKind: if kind of UnitConversion object is undefined
        /// 3. MissingUnit: if units is null or empty for a value type that needs conversion.
        /// 4. InvalidCountry: if country object is null for a currency value type.
        /// 5. InvalidEBY: if the economic base year of a currency value type is out of the valid range.
        /// 6. InvalidSoftwareLanguage: if the software language is invalid for a currency or software size value type.
        /// 7. UnitNeedConversion: if UnitConversion needs a conversion.
        /// 8. UnitNotSupport: if unit is not valid unit as not exists in the unit list.
        /// 9. Undefined: if all the above validation is passed and returns undefined.
        /// </summary>
        /// <param name="columnInfo"></param>
        /// <returns>DataTypeValidationErrorCode type.</returns>
        public GlobalDefinitions.DataTypeValidationErrorCode ValidateUnitConversion(ColumnInfo columnInfo)
        {
            //validate the columnInfo and the parameter UnitConversion object within it.
            if (m_dataUnitConversionsDict.Count == 0 || columnInfo == null || columnInfo.UnitConversion == null) return GlobalDefinitions.DataTypeValidationErrorCode.ObjectIsNull;

            // The indexer throws KeyNotFoundException when the short name is unknown, so an
            // unknown value type ends in an exception rather than an error code.
            int valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict[columnInfo.UnitConversion.ValueTypeShortName];

            if (columnInfo.UnitConversion.Kind == GlobalDefinitions.Kind.Undefined) return GlobalDefinitions.DataTypeValidationErrorCode.InvalidKind;

            if (ApplicationSpace.Workspace.DataTypes.GetDataType(columnInfo.UnitConversion.ValueTypeShortName).NeedsConversion)
            {
                if (string.IsNullOrEmpty(columnInfo.UnitConversion.Unit)) return GlobalDefinitions.DataTypeValidationErrorCode.MissingUnit;

                if (ApplicationSpace.Workspace.DataTypes.IsCurrency(columnInfo.UnitConversion.ValueTypeShortName))
                {
                    Country country = ApplicationSpace.Workspace.Countries.GetCountry(columnInfo.UnitConversion.CountryCode);

                    if (country == null) return GlobalDefinitions.DataTypeValidationErrorCode.InvalidCountry;

                    if (columnInfo.UnitConversion.EconomicBaseYear.Year < GlobalDefinitions.ValidEBY.Min || columnInfo.UnitConversion.EconomicBaseYear.Year > GlobalDefinitions.ValidEBY.Max)
                    {
                        return GlobalDefinitions.DataTypeValidationErrorCode.InvalidEBY;
                    }

                    if (columnInfo.UnitConversion.SoftwareLanguageId == GlobalDefinitions.INVALID_SOFTWARELANGUAGE_ID) return GlobalDefinitions.DataTypeValidationErrorCode.InvalidSoftwareLanguage;

                    // SupportedUnitList is written back onto the column as a side effect of
                    // validation, so callers can read it after this call on every path that gets
                    // this far.
                    columnInfo.UnitConversion.SupportedUnitList = GetSupportedUnitList(valueType, country, columnInfo.UnitConversion.SoftwareLanguageId);

                    // For currency the conversion check runs before the unit is looked up, so a
                    // column that needs converting reports UnitNeedConversion even when its unit
                    // is not in the supported list; the other branches check the list first.
                    if (ApplicationSpace.Workspace.NeedConversion(columnInfo)) return GlobalDefinitions.DataTypeValidationErrorCode.UnitNeedConversion;

                    if (GlobalDefinitions.ListContainsInCaseSensitive(columnInfo.UnitConversion.SupportedUnitList, columnInfo.UnitConversion.Unit))
                    {
                        return GlobalDefinitions.DataTypeValidationErrorCode.Undefined;
                    }
                    else
                    {
                        return GlobalDefinitions.DataTypeValidationErrorCode.UnitNotSupport;
                    }
                }
                else if (ApplicationSpace.Workspace.DataTypes.IsSoftwareSize(columnInfo.UnitConversion.ValueTypeShortName))
                {
                    if (columnInfo.UnitConversion.SoftwareLanguageId == GlobalDefinitions.INVALID_SOFTWARELANGUAGE_ID) return GlobalDefinitions.DataTypeValidationErrorCode.InvalidSoftwareLanguage;

                    columnInfo.UnitConversion.SupportedUnitList = GetSupportedUnitList(valueType, null, columnInfo.UnitConversion.SoftwareLanguageId);
                    if (GlobalDefinitions.ListContainsInCaseSensitive(columnInfo.UnitConversion.SupportedUnitList, columnInfo.UnitConversion.Unit))
                    {
                        if (ApplicationSpace.Workspace.NeedConversion(columnInfo)) return GlobalDefinitions.DataTypeValidationErrorCode.UnitNeedConversion;

                        return GlobalDefinitions.DataTypeValidationErrorCode.Undefined;
                    }
                    else
                    {
                        return GlobalDefinitions.DataTypeValidationErrorCode.UnitNotSupport;
                    }
                }
                else
                {
                    // Value types that are neither currency nor software size pass language id 0;
                    // the list then holds the units stored under language 0, or nothing when that
                    // type has no rows for language 0.
                    columnInfo.UnitConversion.SupportedUnitList = GetSupportedUnitList(valueType, null, 0);
                    if (GlobalDefinitions.ListContainsInCaseSensitive(columnInfo.UnitConversion.SupportedUnitList, columnInfo.UnitConversion.Unit))
                    {
                        if (ApplicationSpace.Workspace.NeedConversion(columnInfo)) return GlobalDefinitions.DataTypeValidationErrorCode.UnitNeedConversion;

                        return GlobalDefinitions.DataTypeValidationErrorCode.Undefined;
                    }
                    else
                    {
                        return GlobalDefinitions.DataTypeValidationErrorCode.UnitNotSupport;
                    }
                }
            }

            // Value types that need no conversion are accepted whatever their unit, country or
            // language.
            return GlobalDefinitions.DataTypeValidationErrorCode.Undefined;
        }

        /// <summary>
        /// In the DataUnitConversions table, we have a column named IsDefault, only one of the DataUnitConversion objects will has IsDefault is true,
        /// which is treated as default unit for that value type. This function returns the result from the default value type
        /// </summary>
        /// <param name="valueType"></param>
        /// <returns></returns>
        public string GetDefaultUnit(int valueType)
        {
            string result = "";

            // With nothing loaded, an empty string is returned before DataTypeDict is touched, so
            // an unknown value type does not throw in that case.
            if (m_dataUnitConversionsDict.Count == 0) return result;

            DataType dataType = ApplicationSpace.Workspace.DataTypes.DataTypeDict[valueType];

            if (dataType.IsRate)
            {
                // Numerator and Denominator hold the value types of the two parts of a rate.
                int numeratorValueType = Convert.ToInt32(dataType.Numerator);
                int denominatorValueType = Convert.ToInt32(dataType.Denominator);

                string numerator = GetValueTypeDefaultUnit(numeratorValueType);
                string denominator = GetValueTypeDefaultUnit(denominatorValueType);

                // For example a numerator default "a" and a denominator default "b" give "a/b"; if
                // one side has no default the result is like "a/" or "/b".
                result = numerator + "/" + denominator;
            }
            else
            {
                result = GetValueTypeDefaultUnit(valueType);
            }

            return result;
        }

        /// <summary>
        /// This function returns the default unit for the value type
        /// </summary>
        /// <param name="valueType"></param>
        /// <returns></returns>
        public string GetValueTypeDefaultUnit(int valueType)
        {
            // Only rows for DEFAULT_SOFTWARELANGUAGE_ID are searched, so a default flagged under
            // another language is never returned.
            if (!m_dataUnitConversionsDict.ContainsKey(valueType)) return "";

            // The default unit is taken from the default software language only.
            foreach (var u in m_dataUnitConversionsDict[valueType].Where(x=>x.SoftwareLanguageId == GlobalDefinitions.DEFAULT_SOFTWARELANGUAGE_ID).ToList())
            {
                if (u.IsDefault)
                {
                    // If several rows are flagged IsDefault, the first in OrderNum order is used.
                    return u.DataUnit;
                }
            }

            return "";
        }

        /// <summary>
        /// For most value type, this function returns the unit string list for the value type. For rate value types, the list combines numerator and denominator units
        /// </summary>
        /// <param name="valueType"></param>
        /// <param name="country"></param>
        /// <param name="softwareLanguageId"></param>
        /// <returns></returns>
        public List<string> GetSupportedUnitList(int valueType, Country country, int softwareLanguageId)
        {
            List<string> unitList = new List<string>();

            // Throws KeyNotFoundException for a value type missing from DataTypeDict.
            DataType dataType = ApplicationSpace.Workspace.DataTypes.DataTypeDict[valueType];

            if (dataType.IsRate)
            {
                int numeratorValueType = Convert.ToInt32(dataType.Numerator);
                int denominatorValueType = Convert.ToInt32(dataType.Denominator);

                // The numerator list is always built with language 0 while only the denominator
                // uses the caller's language. The country is passed to both, so a currency side
                // must have a non-null country or reading its symbol throws.
                List<string> numeratorLList = GetValueTypeSupportedUnitList(numeratorValueType, country, 0, true);
                List<string> denominatorList = GetValueTypeSupportedUnitList(denominatorValueType, country, softwareLanguageId, true);

                foreach (string numerator in numeratorLList)
                {
                    foreach (string denominator in denominatorList)
                    {
                        // Builds every numerator/denominator pair; for example 2 numerator units
                        // and 3 denominator units give 6 entries such as "a/x", "a/y", "a/z".
                        unitList.Add(numerator + "/" + denominator);
                    }
                }
            }
            else
            {
                unitList = GetValueTypeSupportedUnitList(valueType, country, softwareLanguageId, false);
            }

            return unitList;
        }

        /// <summary>
        /// This function returns a list of unit strings for the value type
        /// 
        /// Few other notes:
        /// 1. For currency value types, returns the country's currency symbol for a rate, otherwise the currency symbols of all countries.
        /// 2. For an invalid software language, returns the whole software language list; otherwise the units of the given software language.
        /// </summary>
        /// <param name="valueType"></param>
        /// <param name="country"></param>
        /// <param name="softwareLanguageId"></param>
        /// <param name="isRate"></param>
        /// <returns></returns>
        public List<string> GetValueTypeSupportedUnitList(int valueType, Country country, int softwareLanguageId, bool isRate)
        {
            List<string> unitList = new List<string>();

            if (!m_dataUnitConversionsDict.ContainsKey(valueType)) return unitList;

            if (ApplicationSpace.Workspace.DataTypes.IsCurrency(valueType))
            {
                if (isRate)
                {
                    // Only the given country's symbol is allowed here, so country must not be null
                    // when a currency is part of a rate.
                    unitList.Add(country.CurrencySymbol);//for currency rate, use rowcountry's currency symbol only
                }
                else
                {
                    foreach (Country c in ApplicationSpace.Workspace.Countries.GetCountries())
                    {
                        // Several countries can share a currency symbol, so duplicates are skipped
                        // to keep each symbol once.
                        if (!unitList.Contains(c.CurrencySymbol)) unitList.Add(c.CurrencySymbol);
                    }
                }
            }
            else if (softwareLanguageId == GlobalDefinitions.INVALID_SOFTWARELANGUAGE_ID)
            {
                foreach (string d in ApplicationSpace.Workspace.SoftwareLanguages.GetSoftwareLanguageDispNames())
                {
                    if (!unitList.Contains(d)) unitList.Add(d);
                }
            }
            else
            {
                // Order follows the OrderNum sort done at load time.
                foreach (DataUnitConversion dataUnitConversion in m_dataUnitConversionsDict[valueType].Where(x => x.SoftwareLanguageId == softwareLanguageId).ToList())
                {
                    unitList.Add(dataUnitConversion.DataUnit);
                }
            }

            return unitList;
        }
        #endregion
    }
}
