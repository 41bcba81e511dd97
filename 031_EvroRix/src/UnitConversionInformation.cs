/*
 * Defines the value-with-unit record that conversion and validation pass around, plus a small
 * record of calibrated column names that it owns. UnitConversion carries a value with its type
 * short name, unit strings, base year, country, language and kind, along with a list of supported
 * units and a validation error code. Setting ErrorCode rebuilds ErrorMessage from the code and the
 * current fields, so those fields should be set before the code. Copy produces a record with its
 * own unit list and its own calibration info. CompareSourceInfo reports whether the
 * source-describing fields of two records differ.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace EvroRix
{
   public class CalibratedColumnInfo
   {
      private bool m_calibrated = false;
      public bool Calibrated
      {
         get
         {
            return m_calibrated;
         }
         set
         {
            m_calibrated = value;
         }
      }

      private string m_inputName = "";
      public string InputName
      {
         get
         {
            return m_inputName;
         }
         set
         {
            m_inputName = value;
         }
      }

      private string m_outputName = "";
      public string OutputName
      {
         get
         {
            return m_outputName;
         }
         set
         {
            m_outputName = value;
         }
      }

      /// <summary>
      /// Puts the object back into the same state as a newly created instance.
      /// </summary>
      public void SetDefaultValues()
      {
         m_calibrated = false;
         m_inputName = "";
         m_outputName = "";
      }
      
      /// <summary>
      /// Copies field by field into a new instance. The fields are a bool and strings, so the copy
      /// shares nothing that can be changed.
      /// </summary>
      public CalibratedColumnInfo Copy()
      {
         CalibratedColumnInfo cci = new CalibratedColumnInfo();
         cci.m_calibrated = m_calibrated;
         cci.m_inputName = m_inputName;
         cci.m_outputName = m_outputName;
         return cci;
      }
   }
   
   public class UnitConversion
   {
      private string m_valueTypeShortName;
      private object m_value;
      private string m_unit;
      private string m_fullUnit;
      private DateTime m_economicBaseYear;
      private string m_countryCode;
      private string m_countryId;
      private int m_softwareLanguageId;
      private GlobalDefinitions.Kind m_kind = GlobalDefinitions.Kind.Attribute;
      /// <summary>
      /// Created by the field initializer, which runs before the constructor, because
      /// SetDefaultValues calls into this object.
      /// </summary>
      private CalibratedColumnInfo m_calibratedColumnInfo = new CalibratedColumnInfo();

      private List<string> m_supportedUnitList;

      private GlobalDefinitions.DataTypeValidationErrorCode m_errorCode;
      private string m_errorMessage;
      #region --Interface-Public--
      public UnitConversion()
      {
         SetDefaultValues();
      }

      /// <summary>
      /// Called by the constructor, and can also be used to reuse an instance. DateTime.MinValue
      /// marks an unset base year, which ConvertUnits checks for. Setting the Undefined code
      /// directly on the field leaves ErrorMessage empty without regenerating it.
      /// </summary>
      public void SetDefaultValues()
      {
         m_valueTypeShortName = string.Empty;
         m_value = null;
         m_unit = string.Empty;
         m_fullUnit = string.Empty;
         m_economicBaseYear = DateTime.MinValue;
         m_countryCode = string.Empty;
         m_countryId = string.Empty;
         m_softwareLanguageId = 0;
         m_calibratedColumnInfo.SetDefaultValues();

         // A new list is assigned rather than clearing the old one, so a list passed in through
         // the SupportedUnitList setter is not emptied.
         m_supportedUnitList = new List<string>();
         m_kind = GlobalDefinitions.Kind.Attribute;
         m_errorCode = GlobalDefinitions.DataTypeValidationErrorCode.Undefined;
         m_errorMessage = string.Empty;
      }

      /// <summary>
      /// The copy gets a fresh unit list holding the same strings and its own CalibratedColumnInfo.
      /// Value is copied as a reference, so a mutable object stored there would be shared between
      /// the two records.
      /// </summary>
      public UnitConversion Copy()
      {
         UnitConversion unc = new UnitConversion();                     
         unc.ValueTypeShortName = m_valueTypeShortName;
         unc.Value = m_value;
         unc.Unit = m_unit;
         unc.FullUnit = m_fullUnit;
         unc.EconomicBaseYear = m_economicBaseYear;
         unc.CountryCode = m_countryCode;
         unc.CountryId = m_countryId;
         unc.m_softwareLanguageId = m_softwareLanguageId;
         // The units are added before ErrorCode is set, because setting ErrorCode regenerates the
         // message from this list.
         unc.SupportedUnitList.AddRange(m_supportedUnitList);
         unc.Kind = m_kind;
         unc.CalibColumnInfo = m_calibratedColumnInfo.Copy();
         unc.ErrorCode = m_errorCode;
         // ErrorMessage is assigned after ErrorCode, so the copy keeps the original's message
         // text, including one set by hand, instead of the regenerated one.
         unc.ErrorMessage = m_errorMessage;
         return unc;
      }

      /// <summary>
      /// Returns true when any of the listed fields differs, and false when all match or when the
      /// argument is null. Value, the supported units, the calibration info and the error state are
      /// not compared. String fields are compared with case-sensitive equality.
      /// </summary>
      public bool CompareSourceInfo(UnitConversion unc)
      {
         if (unc == null)
         {
            return false;
         }

         if (m_valueTypeShortName != unc.ValueTypeShortName ||
            m_unit != unc.Unit ||
            m_fullUnit != unc.FullUnit ||
            m_countryCode != unc.CountryCode ||
            m_countryId != unc.CountryId ||
            m_economicBaseYear != unc.EconomicBaseYear ||
            m_softwareLanguageId != unc.SoftwareLanguageId ||
            m_kind != unc.Kind)
         {
            return true;
         }
         return false;
      }
      #endregion

      #region --Properties--
      public string ValueTypeShortName
      {
         get
         {
            return m_valueTypeShortName;
         }
         set
         {
            m_valueTypeShortName = value;
         }
      }
      public object Value
      {
         get
         {
            return m_value;
         }
         set
         {
            m_value = value;
         }
      }
      public string Unit
      {
         get
         {
            return m_unit;
         }
         set
         {
            m_unit = value;
         }
      }
      public string FullUnit
      {
         get
         {
            return m_fullUnit;
         }
         set
         {
            m_fullUnit = value;
         }
      }
      public DateTime EconomicBaseYear
      {
         get
         {
            return m_economicBaseYear;
         }
         set
         {
            m_economicBaseYear = value;
         }
      }
      public string CountryCode
      {
         get
         {
            return m_countryCode;
         }
         set
         {
            m_countryCode = value;
         }
      }

      public string CountryId
      {
         get
         {
            return m_countryId;
         }
         set
         {
            m_countryId = value;
         }
      }

      public int SoftwareLanguageId
      {
         get
         {
            return m_softwareLanguageId;
         }
         set
         {
            m_softwareLanguageId = value;
         }
      }

      public List<string> SupportedUnitList
      {
         get
         {
            return m_supportedUnitList;
         }
         set
         {
            m_supportedUnitList = value;
         }
      }
      
      public GlobalDefinitions.Kind Kind
      {
         get
         {
            return m_kind;
         }
         set
         {
            m_kind = value;
         }
      }

      public CalibratedColumnInfo CalibColumnInfo
      {
         get
         {
            return m_calibratedColumnInfo;
         }
         set
         {
            m_calibratedColumnInfo = value;
         }
      }

      public GlobalDefinitions.DataTypeValidationErrorCode ErrorCode
      {
         get
         {
            return m_errorCode;
         }
         set
         {
            m_errorCode = value;
            // The message is rebuilt on every assignment, from the fields as they are at that
            // moment.
            GenerateErrorMessage();
         }
      }

      public string ErrorMessage
      {
         get
         {
            return m_errorMessage;
         }
         set
         {
            m_errorMessage = value;
         }
      }
      #endregion

      #region --Private--
      /// <summary>
      /// Maps each code to a fixed message or one built from the fields. Undefined and any unlisted
      /// code give an empty string. supportedUnitString joins the units with commas and no spaces,
      /// for example "The supported units are: a,b", and only MissingUnit uses it.
      /// </summary>
      private void GenerateErrorMessage()
      {
         string supportedUnitString = "The supported units are: " + String.Join(",", m_supportedUnitList.ToArray());
         switch (m_errorCode)
         {
            case GlobalDefinitions.DataTypeValidationErrorCode.ObjectIsNull:
               m_errorMessage = "DataUnitConversion Table or UnitConversion Object is null";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.NewPropertyMissingValueType:
               m_errorMessage = "Missing value type definition or not included in brackets.";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.ExistingPropertyMissingValueType:
               m_errorMessage = "Missing value type definition or not included in brackets.";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.InvalidValueType:
               m_errorMessage = "Value Type [" + m_valueTypeShortName + "] is not supported!";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.MissingRequiredEBYColumn:
               m_errorMessage = "Economic Base Year(EBY) value is required for value type [" + m_valueTypeShortName + "]";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.MissingUnit:
               m_errorMessage = "Data unit is empty! " + supportedUnitString;
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.UnitNotSupport:
               m_errorMessage = "Data unit '" + m_fullUnit + "' is not supported!";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.UnitNeedConversion:
               m_errorMessage = "Multiple units are used in this column or different unit already used in the project.";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.InvalidKind:
               m_errorMessage = "Invalid kind definition.";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.InvalidCountry:
               m_errorMessage = "Invalid country definition.";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.InvalidEBY:
               m_errorMessage = "Invalid economic base year.";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.InvalidSoftwareLanguage:
               m_errorMessage = "Invalid software language.";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.FixColumnHeaderFirst:
               m_errorMessage = "Please fix the type definition in its column header first.";
               break;
            // This branch calls ToString on Value, so Value must be non-null before this code is
            // assigned.
            case GlobalDefinitions.DataTypeValidationErrorCode.ValueNotMatchTypeDefinition:
               m_errorMessage = "'" + m_value.ToString() + "' doesn't match its type definition '" + m_valueTypeShortName + "' in its column header.";
               break;
            case GlobalDefinitions.DataTypeValidationErrorCode.Undefined:
            default:
               m_errorMessage = "";
               break;
         }
      }
      #endregion
   }
}
