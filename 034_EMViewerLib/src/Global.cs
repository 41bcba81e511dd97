/*
 * Shared parsing and naming settings: number and date styles, an en-US culture, and a helper that
 * shortens worksheet names to the 31-character tab name limit.
 */
using System;
using System.Globalization;
using SpreadsheetGear;

namespace EMViewerLib
{
    public static class Global
    {
        public static int MaxWorksheetTabNamelength = 31;

        // Number formatting parameters
        public static NumberStyles NumStyle = NumberStyles.AllowDecimalPoint | NumberStyles.AllowThousands | NumberStyles.AllowCurrencySymbol;
        public static DateTimeStyles DateStyle = DateTimeStyles.None;
        public static CultureInfo EngCulture = CultureInfo.CreateSpecificCulture("en-US");

        public enum WorksheetType
        {
            Mapping,
            Attribute
        }

        public static string GetValidWorksheetName(string worksheetName)
        {
            // A longer name keeps only its first 31 characters, e.g. a 40-character name loses its
            // last 9; a null name throws here.
            if (worksheetName.Length > MaxWorksheetTabNamelength) return worksheetName.Substring(0, MaxWorksheetTabNamelength);
            else return worksheetName;
        }

    }
}
