/*
 * Loads the data type definitions from the DataTypes database table and answers questions about
 * them. DataType is one row: a value type id, an intrinsic type, rate and currency flags,
 * numerator and optional denominator type ids, visibility flags and names. DataTypes reads the
 * whole table once in its constructor and builds lookups by value type, short name and display
 * name, along with maps from value type to CLR type and to intrinsic type. The query methods read
 * only these dictionaries, which are also exposed for direct indexing, as the conversion engine
 * does. Most queries return false, null or an empty string for unknown names or ids.
 */
using System;
using System.Data;
using System.Collections.Generic;
using TPDotNetDll.Database;

namespace EvroRix
{
   /// <summary>
   /// One definition row. Numerator and Denominator hold the value type ids of other rows, and the
   /// engine looks up each part of a rate separately through them. The int ids default to -1.
   /// </summary>
   public class DataType
   {
      private int m_valueType = -1;
      public int ValueType {
         get
         {
            return m_valueType;
         }
         set
         {
            m_valueType = value;
         }
      }

      /// <summary>
      /// Stored as an int; DataTypes casts it to GlobalDefinitions.IntrinsicTypeEnum when reading
      /// it.
      /// </summary>
      private int m_intrinsicType = -1;
      public int IntrinsicType {
         get
         {
            return m_intrinsicType;
         }
         set
         {
            m_intrinsicType = value;
         }
      }

      private bool m_isRate = false;
      public bool IsRate {
         get
         {
            return m_isRate;
         }
         set
         {
            m_isRate = value;
         }
      }

      private int m_numerator = -1;
      public int Numerator {
         get
         {
            return m_numerator;
         }
         set
         {
            m_numerator = value;
         }
      }

      /// <summary>
      /// Null when the row's Denominator column is empty. The engine reads .Value only for rate
      /// types.
      /// </summary>
      private Nullable<int> m_denominator = null;
      public Nullable<int> Denominator {
         get
         {
            return m_denominator;
         }
         set
         {
            m_denominator = value;
         }
      }

      private bool m_isCurrency = false;
      public bool IsCurrency {
         get
         {
            return m_isCurrency;
         }
         set
         {
            m_isCurrency = value;
         }
      }
      private bool m_isSelectable = false;
      public bool IsSelectable
      {
         get
         {
            return m_isSelectable;
         }
         set
         {
            m_isSelectable = value;
         }
      }

      /// <summary>
      /// When false, the conversion engine returns a factor of 1.0 for this part without consulting
      /// any table.
      /// </summary>
      private bool m_needsConversion = false;
      public bool NeedsConversion {
         get
         {
            return m_needsConversion;
         }
         set
         {
            m_needsConversion = value;
         }
      }

      private bool m_visibleInAnalyst = false;
      public bool VisibleInAnalyst {
         get
         {
            return m_visibleInAnalyst;
         }
         set
         {
            m_visibleInAnalyst = value;
         }
      }

      private bool m_visibleInPlannerOptions = false;
      public bool VisibleInPlannerOptions {
         get
         {
            return m_visibleInPlannerOptions;
         }
         set
         {
            m_visibleInPlannerOptions = value;
         }
      }

      private bool m_visibleAttribute = false;
      public bool VisibleAttribute
      {
         get
         {
            return m_visibleAttribute;
         }
         set
         {
            m_visibleAttribute = value;
         }
      }

      private bool m_isCustomizable = false;
      public bool IsCustomizable
      {
         get
         {
            return m_isCustomizable;
         }
         set
         {
            m_isCustomizable = value;
         }
      }

      private string m_shortName = "";
      public string ShortName {
         get
         {
            return m_shortName;
         }
         set
         {
            m_shortName = value;
         }
      }

      private string m_displayName = "";
      public string DisplayName {
         get
         {
            return m_displayName;
         }
         set
         {
            m_displayName = value;
         }
      }

      /// <summary>
      /// Lists and other controls that render items through ToString show the display name.
      /// </summary>
      public override string ToString()
      {
         return m_displayName;
      }

   }

   public class DataTypes
   {
      /// <summary>
      /// Fixed map from intrinsic type to CLR type. A row whose IntrinsicType is not one of these
      /// five throws KeyNotFoundException during loading.
      /// </summary>
      private Dictionary<GlobalDefinitions.IntrinsicTypeEnum, Type> m_intrinsicTypeToDataTypeDict = new Dictionary<GlobalDefinitions.IntrinsicTypeEnum, Type>()
                                                                                 {
                                                                                    { GlobalDefinitions.IntrinsicTypeEnum.Long, typeof(System.Int64) },
                                                                                    { GlobalDefinitions.IntrinsicTypeEnum.Double, typeof(double) },
                                                                                    { GlobalDefinitions.IntrinsicTypeEnum.Date, typeof(DateTime)},
                                                                                    { GlobalDefinitions.IntrinsicTypeEnum.String, typeof(System.String)},
                                                                                    { GlobalDefinitions.IntrinsicTypeEnum.GUID, typeof(Guid)}
                                                                                 };
      public Dictionary<GlobalDefinitions.IntrinsicTypeEnum, Type> IntrinsicTypeToDataTypeDict
      {
         get
         {
            return m_intrinsicTypeToDataTypeDict;
         }
      }

      /// <summary>
      /// Long and Double share the name "Number", so GetIntrinsicName cannot tell them apart.
      /// </summary>
      private Dictionary<GlobalDefinitions.IntrinsicTypeEnum, string> m_intrinsicTypeToName = new Dictionary<GlobalDefinitions.IntrinsicTypeEnum, string>()
                                                                                 {
                                                                                    { GlobalDefinitions.IntrinsicTypeEnum.Long, "Number" },
                                                                                    { GlobalDefinitions.IntrinsicTypeEnum.Double, "Number" },
                                                                                    { GlobalDefinitions.IntrinsicTypeEnum.Date, "Date"},
                                                                                    { GlobalDefinitions.IntrinsicTypeEnum.String, "Text"},
                                                                                    { GlobalDefinitions.IntrinsicTypeEnum.GUID, "Guid"}
                                                                                 };

      public Dictionary<GlobalDefinitions.IntrinsicTypeEnum, string> IntrinsicTypeToNameDict
      {
         get
         {
            return m_intrinsicTypeToName;
         }
      }


      /// <summary>
      /// Keyed by ShortName. This is the lookup ConvertUnits indexes directly, so an unknown short
      /// name throws there rather than returning a default.
      /// </summary>
      private Dictionary<string, int> m_shortNameToValueTypeDict = new Dictionary<string, int>();
      public Dictionary<string, int> ShortNameToValueTypeDict
      {
         get
         {
            return m_shortNameToValueTypeDict;
         }
      }

      /// <summary>
      /// Keyed by DisplayName, and used only as the fallback in IsSupportedValueType and
      /// GetDataType(string).
      /// </summary>
      private Dictionary<string, int> m_longNameToValueTypeDict = new Dictionary<string, int>();
      public Dictionary<string, int> LongNameToValueTypeDict
      {
         get
         {
            return m_longNameToValueTypeDict;
         }
      }

      private Dictionary<int, string> m_valueTypeToShortNameDict = new Dictionary<int, string>();
      public Dictionary<int, string> ValueTypeToShortNameDict {
         get
         {
            return m_valueTypeToShortNameDict;
         }
      }

      private Dictionary<int, Type> m_valueTypeToDataTypeDict = new Dictionary<int, Type>();
      public Dictionary<int, Type> ValueTypeToDataTypeDict {
         get
         {
            return m_valueTypeToDataTypeDict;
         }
      }

      private Dictionary<int, GlobalDefinitions.IntrinsicTypeEnum> m_valueTypeToIntrinsicTypeDict = new Dictionary<int, GlobalDefinitions.IntrinsicTypeEnum>();
      public Dictionary<int, GlobalDefinitions.IntrinsicTypeEnum> ValueTypeToIntrinsicTypeDict {
         get
         {
            return m_valueTypeToIntrinsicTypeDict;
         }
      }

      private Dictionary<int, DataType> m_dataTypeDict = new Dictionary<int, DataType>();
      public Dictionary<int, DataType> DataTypeDict {
         get
         {
            return m_dataTypeDict;
         }
      }
      /// <summary>
      /// Every dictionary is filled once the constructor returns; nothing in this class reloads
      /// them later.
      /// </summary>
      public DataTypes(Connections connections)
      {
         SetDefaultValues(connections);
      }
      
      private void SetDefaultValues(Connections connections)
      {
         // DataTypeDict is cleared here, while the other value-type dictionaries are cleared in
         // SetDictionaries.
         DataTypeDict.Clear();
         DataTable dtDataType = new DataTable();
         String sqlCommand = "SELECT * FROM DataTypes";
         dtDataType = Recordset.ReadDataTable(connections.Connection, sqlCommand);
         // A table with repeated ValueType values cannot take this key.
         dtDataType.PrimaryKey = new DataColumn[] { dtDataType.Columns["ValueType"] };
         SetDictionaries(dtDataType);
      }

      /// <summary>
      /// Builds every lookup in one pass over the rows. Dictionary.Add throws ArgumentException on
      /// a repeated value type, short name or display name, so all three must be unique across
      /// rows. A null table returns before anything is cleared.
      /// </summary>
      private void SetDictionaries(DataTable dataTypeTable)
      {
         if (dataTypeTable == null)
         {
            return;
         }
         m_shortNameToValueTypeDict.Clear();
         m_longNameToValueTypeDict.Clear();
         m_valueTypeToShortNameDict.Clear();
         m_valueTypeToDataTypeDict.Clear();
         m_valueTypeToIntrinsicTypeDict.Clear();

         foreach (DataRow row in dataTypeTable.Rows)
         {
            DataType dataType = new DataType();
            // Convert.ToInt16 throws OverflowException for ids outside -32768..32767.
            dataType.ValueType = Convert.ToInt16(row["ValueType"]);
            dataType.IntrinsicType = Convert.ToInt16(row["IntrinsicType"]);
            dataType.IsRate = Convert.ToBoolean(row["IsRate"]);
            dataType.Numerator = Convert.ToInt16(row["Numerator"]);
            // A database NULL arrives as DBNull, whose ToString is the empty string, so a missing
            // denominator becomes null.
            if(row["Denominator"].ToString() == "")
            {
               dataType.Denominator = null;
            }
            else
            {
               dataType.Denominator = Convert.ToInt16(row["Denominator"]);
            }
            dataType.IsCurrency = Convert.ToBoolean(row["IsCurrency"]);
            dataType.IsSelectable = Convert.ToBoolean(row["IsSelectable"]);
            dataType.NeedsConversion = Convert.ToBoolean(row["NeedsConversion"]);
            dataType.VisibleInAnalyst = Convert.ToBoolean(row["VisibleInAnalyst"]);
            dataType.VisibleInPlannerOptions = Convert.ToBoolean(row["VisibleInPlannerOptions"]);
            dataType.VisibleAttribute = Convert.ToBoolean(row["VisibleAttribute"]);
            dataType.IsCustomizable = Convert.ToBoolean(row["IsCustomizable"]);
            dataType.ShortName = row["ShortName"].ToString();
            dataType.DisplayName = row["DisplayName"].ToString();
            // The SelectionItem type is always stored as the String intrinsic, whatever the table
            // says. This also fixes its CLR type and intrinsic-type entries below.
            if(dataType.ShortName == "SelectionItem")
            {
               dataType.IntrinsicType = (int)GlobalDefinitions.IntrinsicTypeEnum.String;
            }

            m_dataTypeDict.Add(dataType.ValueType, dataType);

            m_shortNameToValueTypeDict.Add(dataType.ShortName, dataType.ValueType);
            m_longNameToValueTypeDict.Add(dataType.DisplayName, dataType.ValueType);
            m_valueTypeToShortNameDict.Add(dataType.ValueType, dataType.ShortName);
            GlobalDefinitions.IntrinsicTypeEnum eIntrinsicValue = (GlobalDefinitions.IntrinsicTypeEnum)dataType.IntrinsicType;
            Type t = m_intrinsicTypeToDataTypeDict[eIntrinsicValue];
            m_valueTypeToDataTypeDict.Add(dataType.ValueType, t);
            m_valueTypeToIntrinsicTypeDict.Add(dataType.ValueType, eIntrinsicValue);
         }
      }

      /// <summary>
      /// True when the name matches either a short name or a display name. Matching is
      /// case-sensitive because the dictionaries use the default string comparer.
      /// </summary>
      public bool IsSupportedValueType(string valueTypeName)
      {
        if(m_shortNameToValueTypeDict.ContainsKey(valueTypeName))
        {
          return true;
        }
        else if (m_longNameToValueTypeDict.ContainsKey(valueTypeName))
        {
          return true;
        }
        return false;
      }

      /// <summary>
      /// The string overloads accept short names only and return false for unknown names.
      /// </summary>
      public bool IsCurrency(string valueTypeShortName)
      {
         if (m_shortNameToValueTypeDict.ContainsKey(valueTypeShortName))
         {
            int valueType = m_shortNameToValueTypeDict[valueTypeShortName];
            return IsCurrency(valueType);           
         }
         return false;
      }

      public bool IsRate(string valueTypeShortName)
      {
         if (m_shortNameToValueTypeDict.ContainsKey(valueTypeShortName))
         {
            int valueType = m_shortNameToValueTypeDict[valueTypeShortName];
            return IsRate(valueType);
         }
         return false;
      }

      public bool IsNumericType(string valueTypeShortName)
      {
         if(m_shortNameToValueTypeDict.ContainsKey(valueTypeShortName))
         {
            int valueType = m_shortNameToValueTypeDict[valueTypeShortName];
            return IsNumericType(valueType);
         }
         return false;
      }

      public bool IsSoftwareSize(string valueTypeShortName)
      {
         if (m_shortNameToValueTypeDict.ContainsKey(valueTypeShortName))
         {
            int valueType = m_shortNameToValueTypeDict[valueTypeShortName];
            return IsSoftwareSize(valueType);
         }
         return false;
      }

      public bool IsCurrency(int valueType)
      {
         if(m_dataTypeDict.ContainsKey(valueType) &&
            m_dataTypeDict[valueType].IsCurrency)
         {
            return true;
         }
         return false;
      }

      public bool IsRate(int valueType)
      {
         if(m_dataTypeDict.ContainsKey(valueType) &&
            m_dataTypeDict[valueType].IsRate)
         {
            return true;
         }
         return false;
      }

      /// <summary>
      /// For a rate, the test uses the type named by Denominator; otherwise it uses the type
      /// itself. It matches only the exact short name "Software Size". A rate with no denominator
      /// throws InvalidOperationException.
      /// </summary>
      public bool IsSoftwareSize(int valueType)
      {
         if (m_dataTypeDict.ContainsKey(valueType))
         {
            DataType dataType = m_dataTypeDict[valueType];
            string numeratorValueTypeShortName = string.Empty;
            if (dataType.IsRate)
            {
               int numerator = dataType.Denominator.Value;
               numeratorValueTypeShortName = m_dataTypeDict[numerator].ShortName;
            }
            else
            {
               numeratorValueTypeShortName = dataType.ShortName;
            }

            if (numeratorValueTypeShortName == "Software Size")
            {
               return true;
            }
            return false;
         }
         return false;
      }

      /// <summary>
      /// Numeric means the intrinsic type is Double or Long, the same two that ConvertUnits
      /// accepts.
      /// </summary>
      public bool IsNumericType(int valueType)
      {
         if(m_dataTypeDict.ContainsKey(valueType))
         {
            GlobalDefinitions.IntrinsicTypeEnum intrinsicType = (GlobalDefinitions.IntrinsicTypeEnum)m_dataTypeDict[valueType].IntrinsicType;
            if (intrinsicType == GlobalDefinitions.IntrinsicTypeEnum.Double ||
                 intrinsicType == GlobalDefinitions.IntrinsicTypeEnum.Long)
            {
               return true;
            }
            return false;
         }
         return false;
      }

      public bool IsTextType(int valueType)
      {
         if(m_dataTypeDict.ContainsKey(valueType))
         {
            if(m_dataTypeDict[valueType].IntrinsicType == (int)GlobalDefinitions.IntrinsicTypeEnum.String)
            {
               return true;
            }
            return false;
         }
         return false;
      }

      public DataType GetDataType(int valueType)
      {
         if(!m_dataTypeDict.ContainsKey(valueType))
         {
            return null;
         }
         return m_dataTypeDict[valueType];
      }

      /// <summary>
      /// A short name match wins over a display name match when a string is both.
      /// </summary>
      public DataType GetDataType(string valueTypeName)
      {
         if(m_shortNameToValueTypeDict.ContainsKey(valueTypeName))
         {
            int valueType = m_shortNameToValueTypeDict[valueTypeName];
            return GetDataType(valueType);
         }
         else if(m_longNameToValueTypeDict.ContainsKey(valueTypeName))
         {
            int valueType = m_longNameToValueTypeDict[valueTypeName];
            return GetDataType(valueType);
         }
         return null;
      }

      /// <summary>
      /// Keeps the types that IsNumericType accepts.
      /// </summary>
      public List<DataType> GetNumericDataTypes()
      {
         List<DataType> numericDataTypeList = new List<DataType>();
         foreach (KeyValuePair<int, DataType> kvp in m_dataTypeDict)
         {
            if(IsNumericType(kvp.Key))
            {
               numericDataTypeList.Add(kvp.Value);
            }
         }
         return numericDataTypeList;
      }

      /// <summary>
      /// Keeps only the types with VisibleAttribute set; the other flags are not checked.
      /// </summary>
      public List<DataType> GetDataTypes()
      {
         List<DataType> dataTypeList = new List<DataType>();
         foreach (KeyValuePair<int, DataType> kvp in m_dataTypeDict)
         {
            if (kvp.Value.VisibleAttribute)
            {
               dataTypeList.Add(kvp.Value);
            }
         }
         return dataTypeList;
      }

      /// <summary>
      /// Returns "" for an unknown short name; a type whose intrinsic type is Double, for example,
      /// gives "Number".
      /// </summary>
      public string GetIntrinsicName(string valueTypeShortName)
      {
         if(!m_shortNameToValueTypeDict.ContainsKey(valueTypeShortName))
         {
            return "";
         }
         int valueType = m_shortNameToValueTypeDict[valueTypeShortName];
         GlobalDefinitions.IntrinsicTypeEnum eIntrinsicType = (GlobalDefinitions.IntrinsicTypeEnum)m_dataTypeDict[valueType].IntrinsicType;
         return m_intrinsicTypeToName[eIntrinsicType];
      }
   }
}
