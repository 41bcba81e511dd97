/*
 * Converts one numeric value from a source unit description to a destination one in up to four
 * steps. First it scales by the unit of the numerator part. For rate types it then divides by a
 * scaling of the denominator unit. For currency types it finally applies an exchange-rate step and
 * an escalation between economic base years. ConvertUnits drives the sequence: for each part it
 * fills a pair of DataUnitConversionOptions through CreateDataUnitConversionOptions and hands them
 * to GetConversionFactorInternal. That method uses per-country CVFactors for currencies and the
 * unit table through FindFactor for everything else. All lookup tables arrive through the
 * constructor and are only read.
 */
using System;

namespace EvroRix
{
   public class DataUnitConversionEngine
   {
      private DataTypes m_dataTypes;
      private DataUnitConversions m_dataUnitConversions;
      private Countries m_countries;
      private CVFactors m_cvFactors;
      private ExchangeRates m_exchangeRates;
      private Escalations m_escalations;

      public DataUnitConversionEngine(DataTypes dataTypes, 
                                      DataUnitConversions dataUnitConversions, 
                                      Countries countries, 
                                      CVFactors cvFactors, 
                                      ExchangeRates exchangeRates, 
                                      Escalations escalations)
      {
         m_dataTypes = dataTypes;
         m_dataUnitConversions = dataUnitConversions;
         m_countries = countries;
         m_cvFactors = cvFactors;
         m_exchangeRates = exchangeRates;
         m_escalations = escalations;
      }

      #region --Interface-Public--

      /// <summary>
      /// Returns without touching the destination when any table or argument is null, when the two
      /// sides differ in value type or kind, or when the intrinsic type is neither Double nor Long.
      /// A value type short name that is not in ShortNameToValueTypeDict throws
      /// KeyNotFoundException from the lookup.
      /// </summary>
      public void ConvertUnits(UnitConversion srcUNC, UnitConversion dstnUNC)
      {
         if (m_dataTypes == null ||
            m_dataUnitConversions == null ||
            m_countries == null ||
            m_cvFactors == null ||
            m_exchangeRates == null ||
            m_escalations == null ||
            srcUNC == null ||
            dstnUNC == null)
         {
            return;
         }

         if (srcUNC.ValueTypeShortName != dstnUNC.ValueTypeShortName ||
            srcUNC.Kind != dstnUNC.Kind)
         {
            return;
         }

         int valueType = m_dataTypes.ShortNameToValueTypeDict[srcUNC.ValueTypeShortName];
         GlobalDefinitions.IntrinsicTypeEnum eIntrinsicType = m_dataTypes.ValueTypeToIntrinsicTypeDict[valueType];
         if (eIntrinsicType != GlobalDefinitions.IntrinsicTypeEnum.Double && eIntrinsicType != GlobalDefinitions.IntrinsicTypeEnum.Long)
         {
            return;
         }

         // The destination starts as a copy of the source value, and each later step multiplies or
         // divides it in place. The source value itself is never changed.
         dstnUNC.Value = srcUNC.Value;
         DataType dataType = m_dataTypes.DataTypeDict[valueType];

         if (m_dataTypes.IsCurrency(valueType))
         {
            // An unset source base year (DateTime.MinValue) is replaced by the current date, and
            // this is written back into the caller's source object. The destination year gets no
            // such default and throws instead.
            if (srcUNC.EconomicBaseYear == DateTime.MinValue)
            {
               srcUNC.EconomicBaseYear = DateTime.Now;
            }

            if (dstnUNC.EconomicBaseYear == DateTime.MinValue)
            {
               throw new Exception("Invalid economic base year!!!");
            }
         }

         DataUnitConversionOptions srcNumeratorOptions = new DataUnitConversionOptions();
         DataUnitConversionOptions dstnNumeratorOptions = new DataUnitConversionOptions();
         DataUnitConversionOptions srcDenominatorOptions = new DataUnitConversionOptions();
         DataUnitConversionOptions dstnDenominatorOptions = new DataUnitConversionOptions();

         // This is the numerator step. For example, a source unit factor of 1000 and a destination
         // unit factor of 1 give a factor of 1000, so 2.5 becomes 2500.
         CreateDataUnitConversionOptions(srcUNC, dstnUNC, dataType, ref srcNumeratorOptions, ref dstnNumeratorOptions, true);
         dstnUNC.Value = ((double)dstnUNC.Value) * GetConversionFactorInternal(dataType, dstnUNC.Kind, srcNumeratorOptions, dstnNumeratorOptions, true);
         // For a rate, the denominator unit is scaled on its own and divided out. A numerator
         // factor of 1000 and a denominator factor of 60 turn 2.5 into 2.5 * 1000 / 60.
         if (m_dataTypes.IsRate(valueType))
         {
            CreateDataUnitConversionOptions(srcUNC, dstnUNC, dataType, ref srcDenominatorOptions, ref dstnDenominatorOptions, false);
            dstnUNC.Value = ((double)dstnUNC.Value) / GetConversionFactorInternal(dataType, dstnUNC.Kind, srcDenominatorOptions, dstnDenominatorOptions, false);
         }

         if (m_dataTypes.IsCurrency(valueType))
         {
            // For the Metric kind, GetConversionFactorInternal returned 1.0 for the currency part,
            // so the currency change happens here through exchange rates. Other kinds already
            // received the CVFactor ratio in the numerator step.
            if (srcUNC.Kind == GlobalDefinitions.Kind.Metric)
            {
               dstnUNC.Value = ApplyExchangeRate(((double)dstnUNC.Value), srcNumeratorOptions, dstnNumeratorOptions);
            }
            // CreateDataUnitConversionOptions gave the destination the source year for currency
            // types, so the exchange rate above compares both countries in the same year. Only now
            // is the destination year set, so that escalation runs from the source year to the
            // destination year in the destination country.
            dstnNumeratorOptions.EBY = dstnUNC.EconomicBaseYear.Year;
            dstnUNC.Value = ApplyEscalation(((double)dstnUNC.Value), dstnNumeratorOptions.CountryCode, srcNumeratorOptions.EBY, dstnNumeratorOptions.EBY);
         }
      }
      #endregion

      #region --Private--

      /// <summary>
      /// Fills a source and destination option pair for either the numerator or the denominator
      /// part. Both are cleared first, so nothing from an earlier use of the pair carries over. For
      /// the denominator part, dataType.Denominator must have a value, or Nullable.Value throws.
      /// ConvertUnits takes this path only for rate types.
      /// </summary>
      private void CreateDataUnitConversionOptions(UnitConversion srcUNC, 
                                                   UnitConversion dstnUNC, 
                                                   DataType dataType,                                                    
                                                   ref DataUnitConversionOptions srcOptions,
                                                   ref DataUnitConversionOptions dstOptions,
                                                   bool isNumerator)
      {
         srcOptions.Clear();            
         dstOptions.Clear();

         srcOptions.CountryCode = srcUNC.CountryCode;
         srcOptions.Units = srcUNC.Unit; 
         srcOptions.EBY = srcUNC.EconomicBaseYear.Year;
         srcOptions.SoftwareLanguageId = srcUNC.SoftwareLanguageId;

         DataType targetDataType = null;
         if (isNumerator)
         {
            targetDataType = m_dataTypes.DataTypeDict[dataType.Numerator];
         }
         else
         {
            targetDataType = m_dataTypes.DataTypeDict[dataType.Denominator.Value];
         }

         dstOptions.CountryCode = dstnUNC.CountryCode;
         dstOptions.Units = dstnUNC.Unit;
         dstOptions.SoftwareLanguageId = dstnUNC.SoftwareLanguageId;
         // When this part is a currency, the destination keeps the source year. The currency
         // factors and exchange rates for both countries are then read for one year, and the
         // change of year is left to the escalation step.
         if (targetDataType.IsCurrency)
         {            
            dstOptions.EBY = srcUNC.EconomicBaseYear.Year;
         }
         else
         {
            dstOptions.EBY = dstnUNC.EconomicBaseYear.Year;
         }
      }
    
      /// <summary>
      /// Multiplies by the destination rate divided by the source rate, each taken at its own
      /// options' year. For example, a source rate of 2 and a destination rate of 6 turn 10 into
      /// 30.
      /// </summary>
      private double ApplyExchangeRate(double originalValue, DataUnitConversionOptions srcOptions, DataUnitConversionOptions dstOptions)
      {
         Country srcCountry = m_countries.GetCountry(srcOptions.CountryCode);
         Country dstCountry = m_countries.GetCountry(dstOptions.CountryCode);

         double ratio = GetExchangeRate(dstCountry.CountryId, dstOptions.EBY) / GetExchangeRate(srcCountry.CountryId, srcOptions.EBY);
         return originalValue * ratio;
      }

      /// <summary>
      /// Looks up the escalation for the country with the given code and scales the value by its
      /// GetFlateValue between the two years.
      /// </summary>
      private double ApplyEscalation(double originalValue, string countryCode, int srcEBY, int dstEBY)
      {         
         Country dstCountry = m_countries.GetCountry(countryCode);
         Escalation escalation = m_escalations.GetEscalation(dstCountry.CountryId);
         return originalValue * escalation.GetFlateValue(srcEBY, dstEBY);
      }

      /// <summary>
      /// Returns the multiplier for one part of the data type. A part not flagged NeedsConversion
      /// gives 1.0. A currency part gives 1.0 for the same country code or for the Metric kind;
      /// otherwise it gives CVFactor(destination) / CVFactor(source) through GetConversionFactor.
      /// For example, 2 at the source and 4 at the destination give (1/2) / (1/4) = 2. If either
      /// country lookup returns null, it throws.
      /// </summary>
      private double GetConversionFactorInternal(DataType dataType, GlobalDefinitions.Kind kind, DataUnitConversionOptions srcOptions, DataUnitConversionOptions dstOptions, bool isNumerator)
      {
         DataType srcDataType = null;
         double factor = 1.0;

         if (isNumerator)
         {
            srcDataType = m_dataTypes.DataTypeDict[dataType.Numerator];
         }
         else
         {
            srcDataType = m_dataTypes.DataTypeDict[dataType.Denominator.Value];
         }

         if (!srcDataType.NeedsConversion)
         {
            return 1.0;
         }

         if (srcDataType.IsCurrency)
         {
            if (srcOptions.CountryCode == dstOptions.CountryCode)
            {
               return 1.0;
            }

            if (kind == GlobalDefinitions.Kind.Metric)
            {
               return 1.0;
            }

            Country srcCountry = m_countries.GetCountry(srcOptions.CountryCode);
            Country dstnCountry = m_countries.GetCountry(dstOptions.CountryCode);
            if (srcCountry != null && dstnCountry != null)
            {
               int srcCountryId = srcCountry.CountryId;
               int dstnCountryId = dstnCountry.CountryId;
               factor = GetConversionFactor(dstnCountryId, dstOptions.EBY);
               return (GetConversionFactor(srcCountryId, srcOptions.EBY) / factor);
            }
            else
            {
               throw new Exception("Invalid Country");
            }
         }
         else
         {
            // An identical unit (compared case-insensitively) in the same language needs no
            // scaling, and neither does an empty unit on either side.
            if ((string.Compare(srcOptions.Units, dstOptions.Units, true) == 0 && srcOptions.SoftwareLanguageId == dstOptions.SoftwareLanguageId) ||
                (srcOptions.Units == "" || dstOptions.Units == ""))
            {
               return 1.0;
            }
            string srcUnits = srcOptions.Units;
            string dstUnits = dstOptions.Units;

            // A compound unit is cut down to its numerator or denominator part. If that part comes
            // back empty, the whole unit string is used.
            if (isNumerator)
            {
               string srcNumerator = GlobalDefinitions.GetNumerator(srcUnits);
               if (srcNumerator != "")
               {
                  srcUnits = srcNumerator;
               }
               string dstnNumerator = GlobalDefinitions.GetNumerator(dstUnits);
               if (dstnNumerator != "")
               {
                  dstUnits = dstnNumerator;
               }
            }
            else
            {
               string srcDeNumerator = GlobalDefinitions.GetDenominator(srcUnits);
               if (srcDeNumerator != "")
               {
                  srcUnits = srcDeNumerator;
               }
               string dstnDeNumerator = GlobalDefinitions.GetDenominator(dstUnits);
               if (dstnDeNumerator != "")
               {
                  dstUnits = dstnDeNumerator;
               }
            }
            // The result is the source factor divided by the destination factor. Units not found
            // in the table count as 1.0, so only the known side contributes.
            factor = FindFactor(srcDataType.ValueType, dstUnits, dstOptions.SoftwareLanguageId);
            return FindFactor(srcDataType.ValueType, srcUnits, srcOptions.SoftwareLanguageId) / factor;             
         }
      }

      /// <summary>
      /// Returns the inverse of the stored CVFactor, so the ratio taken in
      /// GetConversionFactorInternal comes out as destination over source.
      /// </summary>
      private double GetConversionFactor(int countryId, int year)
      {
         return 1.0 / m_cvFactors.GetCVFactor(countryId, year);         
      }

      private double GetExchangeRate(int countryId, int year)
      {
         return m_exchangeRates.GetExchangeRate(countryId, year);
      }

      /// <summary>
      /// An empty unit string and a unit with no entry for this value type and language both give
      /// 1.0.
      /// </summary>
      private double FindFactor(int valueType, string unitString, int softwareLanguageId)
      {
         if (unitString == "")
         {
            return (1.0);
         }

         DataUnitConversion duc = m_dataUnitConversions.GetDataUnitConversion(unitString, valueType, softwareLanguageId);
         if (duc != null)
         {
            return duc.CVFactor;
         }

         return 1.0;
      }
      #endregion
   }
}
