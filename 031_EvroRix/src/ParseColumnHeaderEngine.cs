/*
 * Parses a column header of the form "Name (type; unit; kind)" into a ColumnInfo. For currency or
 * software-size types, the unit is split further on commas: unit, country code, base year and
 * language for currency, and unit and language for software size. ContructFullUnit goes the other
 * way, rebuilding the comma-joined full unit from those parts when it is missing. Lookups use the
 * injected data type, country and language tables, except that ParseHeader resolves type names
 * through the workspace's DataTypes.
 */
using System;

namespace EvroRix
{
    public class ParseColumnHeaderEngine
    {
        private DataTypes _dataTypes;
        private Countries _countries;
        private SoftwareLanguages _softwareLanguages;

        public ParseColumnHeaderEngine(DataTypes dataTypes, Countries countries, SoftwareLanguages softwareLanguages)
        {
            _dataTypes = dataTypes;
            _countries = countries;
            _softwareLanguages = softwareLanguages;
        }
        /// <summary>
        /// For example, "Effort (Hours; hrs)" gives the name "Effort", the type "Hours" or its
        /// short name if known, the unit "hrs" and the kind Attribute.
        /// </summary>
        public ColumnInfo ParseColumnHeader(string columnName)
        {
            ColumnInfo newColumnInfo = new ColumnInfo();

            string propertyName = "";
            string valueTypeShortName = "";
            string unit = "";
            GlobalDefinitions.Kind kind = GlobalDefinitions.Kind.Undefined;

            ParseHeader(columnName.Trim(),
                        out propertyName,
                        out valueTypeShortName,
                        out unit,
                        out kind);

            newColumnInfo.Name = propertyName;
            newColumnInfo.FullName = columnName.Trim();
            newColumnInfo.UnitConversion.ValueTypeShortName = valueTypeShortName;
            newColumnInfo.UnitConversion.FullUnit = unit;
            // Unit starts as the whole unit text and is replaced below by only its first comma
            // part for currency and software-size types.
            newColumnInfo.UnitConversion.Unit = unit;
            newColumnInfo.UnitConversion.Kind = kind;
            newColumnInfo.UnitConversion.CalibColumnInfo.Calibrated = (kind == GlobalDefinitions.Kind.CalibratedInput);

            string countryIdStr = "";
            string countryCodeStr = "";
            // These defaults remain when the unit has no such parts: empty strings,
            // DateTime.MinValue and language id 0.
            DateTime economicBaseYear = DateTime.MinValue;
            int softwareLanguageId = 0;
            string newUnit = "";
            string newUnit2 = "";

            //if it is a currency
            if (_dataTypes.IsCurrency(valueTypeShortName))
            {
                ParseCurrencyUnits(unit, ref newUnit, ref countryIdStr, ref countryCodeStr, ref economicBaseYear, ref softwareLanguageId);
                newColumnInfo.UnitConversion.Unit = newUnit;
            }
            else if (_dataTypes.IsSoftwareSize(valueTypeShortName))
            {
                ParseSoftwareSizeUnits(unit, ref newUnit2, ref softwareLanguageId);
                newColumnInfo.UnitConversion.Unit = newUnit2;
            }

            newColumnInfo.UnitConversion.CountryCode = countryCodeStr;
            newColumnInfo.UnitConversion.CountryId = countryIdStr;
            newColumnInfo.UnitConversion.EconomicBaseYear = economicBaseYear;
            newColumnInfo.UnitConversion.SoftwareLanguageId = softwareLanguageId;

            return newColumnInfo;
        }

        /// <summary>
        /// Fills FullUnit only when Unit is non-empty and FullUnit is empty, so an existing full
        /// unit is never overwritten. For a currency, Unit "K" and CountryCode "US" give "K,US,"
        /// followed by the base year's Year. An unset base year (DateTime.MinValue) contributes 1.
        /// </summary>
        public void ContructFullUnit(UnitConversion unitConversion)
        {
            if (unitConversion == null)
            {
                return;
            }

            if (unitConversion.Unit.Length == 0 || unitConversion.FullUnit.Length > 0)
            {
                return;
            }

            //if it is a currency
            unitConversion.FullUnit = unitConversion.Unit;
            if (_dataTypes.IsCurrency(unitConversion.ValueTypeShortName))
            {
                unitConversion.FullUnit += "," + unitConversion.CountryCode + "," + unitConversion.EconomicBaseYear.Year.ToString();

                // The language name is appended only when the type also counts as software size
                // and the language id resolves.
                if (_dataTypes.IsSoftwareSize(unitConversion.ValueTypeShortName) && _softwareLanguages.GetById(unitConversion.SoftwareLanguageId) != null)
                {
                    unitConversion.FullUnit += "," + _softwareLanguages.GetById(unitConversion.SoftwareLanguageId).DisplayName;
                }
            }
            else if (_dataTypes.IsSoftwareSize(unitConversion.ValueTypeShortName) && _softwareLanguages.GetById(unitConversion.SoftwareLanguageId) != null)
            {
                unitConversion.FullUnit += "," + _softwareLanguages.GetById(unitConversion.SoftwareLanguageId).DisplayName;
            }
        }

        /// <summary>
        /// Kind defaults to Attribute. A header with no ')' becomes the name alone. If the matching
        /// '(' is not found or is at position 0, the method returns with an empty name. The text
        /// between the brackets is split on ';' keeping empty parts, so "(a;;)" gives three parts.
        /// Four or more parts throw.
        /// </summary>
        private void ParseHeader(string headerString, out string propertyName, out string valueTypeShortName, out string unit, out GlobalDefinitions.Kind kind)
        {
            propertyName = "";
            valueTypeShortName = "";
            unit = "";
            kind = GlobalDefinitions.Kind.Attribute;
            headerString = headerString.Trim(new char[] { '"' });

            string header = headerString.Trim();
            // The type section is taken to end at the last ')'. Any text after it is ignored.
            int closeParenPos = header.LastIndexOf(')');
            string dataTypeStr = string.Empty;

            if (closeParenPos < 0)
            {
                propertyName = header;
                return;
            }

            int openParenPos = GlobalDefinitions.FindMatchingOpenParenPos(header);
            if (openParenPos <= 0)
            {
                return;
            }
            propertyName = header.Substring(0, openParenPos).Trim();

            string inputForDataTypeUnit = header.Substring(openParenPos + 1, (closeParenPos - openParenPos - 1)).Trim();
            string[] split = { ";" };
            string[] dataTypeUnit = inputForDataTypeUnit.Split(split, StringSplitOptions.None);
            if (dataTypeUnit.Length == 1)
            {
                dataTypeStr = dataTypeUnit[0].Trim();
            }
            else if (dataTypeUnit.Length == 2)
            {
                dataTypeStr = dataTypeUnit[0].Trim();
                unit = dataTypeUnit[1].Trim();
            }
            else if (dataTypeUnit.Length == 3)
            {
                dataTypeStr = dataTypeUnit[0].Trim();
                unit = dataTypeUnit[1].Trim();
                string kindStr = dataTypeUnit[2].Trim();
                if (kindStr == "")                          //If set to "Attribute", then it is treated as null('###').  So, it should be translated back to Attribute
                {
                    kind = GlobalDefinitions.Kind.Attribute;
                }
                else
                {
                    // Enum.TryParse is case-sensitive. Any unrecognised kind text is stored as
                    // Undefined.
                    if (!Enum.TryParse<GlobalDefinitions.Kind>(kindStr, out kind))
                    {
                        kind = GlobalDefinitions.Kind.Undefined;
                    }
                }
            }
            else
            {
                throw new Exception("Invalid column name!!!");
            }

            // An unknown type name is kept verbatim as the short name.
            DataType dataType = ApplicationSpace.Workspace.DataTypes.GetDataType(dataTypeStr);
            if (dataType != null)
            {
                valueTypeShortName = dataType.ShortName;
            }
            else
            {
                valueTypeShortName = dataTypeStr;           // this could be the full name because dataTypeStr should already be shortname
            }
        }

        /// <summary>
        /// Empty parts are dropped before counting, so "K,,X" gives two parts and X is read as the
        /// country code, not the base year. Five or more parts throw. An empty unit returns with
        /// every ref left unchanged.
        /// </summary>
        private void ParseCurrencyUnits(string unit, ref string unitWithoutCurrencyInfo, ref string countryIdStr, ref string countryCodeStr, ref DateTime economicBaseYear, ref int softwareLanguageId)
        {
            if (String.IsNullOrEmpty(unit))
            {
                return;
            }

            unit = unit.Trim();

            string[] split = { "," };
            string[] currencyUnits = unit.Split(split, StringSplitOptions.RemoveEmptyEntries);

            countryCodeStr = "";
            string economicBaseYearStr = "";
            if (currencyUnits.Length == 1)
            {
                unitWithoutCurrencyInfo = currencyUnits[0].Trim();
            }
            else if (currencyUnits.Length == 2)
            {
                unitWithoutCurrencyInfo = currencyUnits[0].Trim();
                countryCodeStr = currencyUnits[1].Trim();
            }
            else if (currencyUnits.Length == 3)
            {
                unitWithoutCurrencyInfo = currencyUnits[0].Trim();
                countryCodeStr = currencyUnits[1].Trim();
                economicBaseYearStr = currencyUnits[2].Trim();
                DateTime yearTemp = DateTime.MinValue;
                // Builds the date from "1/1/" plus the year text, so day/month order in the
                // current culture does not matter. Unparsable year text leaves economicBaseYear
                // unchanged.
                if (economicBaseYearStr != "" && DateTime.TryParse("1/1/" + economicBaseYearStr, out yearTemp))
                {
                    economicBaseYear = yearTemp;
                }
            }
            else if (currencyUnits.Length == 4)
            {
                unitWithoutCurrencyInfo = currencyUnits[0].Trim();
                countryCodeStr = currencyUnits[1].Trim();
                economicBaseYearStr = currencyUnits[2].Trim();
                DateTime yearTemp = DateTime.MinValue;
                if (economicBaseYearStr != "" && DateTime.TryParse("1/1/" + economicBaseYearStr, out yearTemp))
                {
                    economicBaseYear = yearTemp;
                }

                string softwareLanguageName = currencyUnits[3].Trim();
                softwareLanguageId = _softwareLanguages.GetIdByName(softwareLanguageName);
            }
            else
            {
                throw new Exception("Invalid Currency Units");
            }

            // The country id is set only when the code is found. Otherwise it keeps the caller's
            // value, which ParseColumnHeader starts as "".
            if (_countries.GetCountry(countryCodeStr) != null)
            {
                Country c = _countries.GetCountry(countryCodeStr);
                countryIdStr = c.CountryId.ToString();
            }
        }

        /// <summary>
        /// One part sets the language id to 0, two parts look the language up by name, and more
        /// parts throw. An empty unit returns with the refs unchanged.
        /// </summary>
        private void ParseSoftwareSizeUnits(string unit, ref string unitWithoutLanguageInfo, ref int softwareLanguageId)
        {
            if (String.IsNullOrEmpty(unit))
            {
                return;
            }

            unit = unit.Trim();

            string[] split = { "," };
            string[] softwareUnits = unit.Split(split, StringSplitOptions.RemoveEmptyEntries);

            if (softwareUnits.Length == 1)
            {
                unitWithoutLanguageInfo = softwareUnits[0].Trim();
                softwareLanguageId = 0;
            }
            else if (softwareUnits.Length == 2)
            {
                unitWithoutLanguageInfo = softwareUnits[0].Trim();
                string softwareLanguageName = softwareUnits[1].Trim();
                softwareLanguageId = _softwareLanguages.GetIdByName(softwareLanguageName);
            }
            else
            {
                throw new Exception("Invalid Software Size Units");
            }
        }

    }
}
