/*
 * Holds one unit-conversion entry: a unit string and its display form, the value type and software
 * language it belongs to, ordering and default flags, an owning user id, and the numeric CVFactor.
 * The conversion engine finds such an entry by unit string, value type and language. It reads
 * CVFactor from the source unit's entry and from the destination unit's entry, and scales the
 * value by the first divided by the second.
 */
using System;

namespace EvroRix
{
   public class DataUnitConversion
   {
      private Guid m_userId;
      private int m_type;
      private int m_orderNum;
      private bool m_isDefault;
      private string m_dataUnit;
      private double m_cvFactor;
      private string m_convertFromShown;
      private string m_measurement;
      private int m_softwareLanguageId;
      private string m_displayDataUnit;

      /// <summary>
      /// A default entry has an empty user id, a type of -1, empty strings and a CVFactor of 1.0.
      /// Because the factor is 1.0 and not zero, an untouched entry leaves a value unchanged when
      /// the engine uses it.
      /// </summary>
      public DataUnitConversion()
      {
         m_userId = Guid.Empty;
         m_type = -1;
         m_orderNum = 0;
         m_isDefault = false;
         m_dataUnit = "";
         m_cvFactor = 1.0;
         m_convertFromShown = "";
         m_measurement = "";
         m_softwareLanguageId = 0;
         m_displayDataUnit = string.Empty;
      }

      #region --Public-Interface--
      public Guid UserId
      {
         get
         {
            return m_userId;
         }
         set
         {
            m_userId = value;
         }
      }

      public int Type
      {
         get
         {
            return m_type;
         }
         set
         {
            m_type = value;
         }
      }

      public int OrderNum
      {
         get
         {
            return m_orderNum;
         }
         set
         {
            m_orderNum = value;
         }
      }

      public bool IsDefault
      {
         get
         {
            return m_isDefault;
         }
         set
         {
            m_isDefault = value;
         }
      }

     public string DataUnit
      {
         get
         {
            return m_dataUnit;
         }
         set
         {
            m_dataUnit = value;
         }
      }

      public string DisplayDataUnit
      {
         get
         {
            return m_displayDataUnit;
         }
         set
         {
            m_displayDataUnit = value;
         }
      }

      /// <summary>
      /// This factor only matters relative to other entries of the same value type. The engine
      /// divides the source unit's factor by the destination unit's factor and multiplies the value
      /// by the result. For example, a source factor of 1000 and a destination factor of 1 turn a
      /// value of 3 into 3 * 1000 / 1 = 3000.
      /// </summary>
      public double CVFactor
      {
         get
         {
            return m_cvFactor;
         }
         set
         {
            m_cvFactor = value;
         }
      }

      public string ConvertFromShown
      {
         get
         {
            return m_convertFromShown;
         }
         set
         {
            m_convertFromShown = value;
         }
      }

      public string Measurement
      {
         get
         {
            return m_measurement;
         }
         set
         {
            m_measurement = value;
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
      #endregion
   }
}
