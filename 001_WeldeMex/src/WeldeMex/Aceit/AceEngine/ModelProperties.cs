/*
 * Wraps a native model-properties object reached through m_MPConfig. It adds static year-range
 * checks and conversion between unit choices and short unit strings. Each property setter forwards
 * its value to a matching Module1 function and then calls GC.KeepAlive(this). That keeps the
 * wrapper reachable until the native call returns, so finalization cannot release the native data
 * mid-call. Dispose releases the native side first and then defers to the base class.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class ModelProperties : CaseConfiguration
    {
        /// <summary>
        /// Both ranges are inclusive: valid years run from 1910 to 2999 and ACE years from 1940 to
        /// 2150. For example, 1930 passes IsValidYear but fails IsValidAceYear.
        /// </summary>
        public static int MINIMUM_VALID_YEAR = 1910;
        public static int MAXIMUM_VALID_YEAR = 2999;
        public static int MINIMUM_ACE_YEAR = 1940;
        public static int MAXIMUM_ACE_YEAR = 2150;

        public static bool IsValidYear(int Year)
        {
            return ((Year >= MINIMUM_VALID_YEAR) && (Year <= MAXIMUM_VALID_YEAR));
        }

        public static bool IsValidAceYear(int Year)
        {
            return ((Year >= MINIMUM_ACE_YEAR) && (Year <= MAXIMUM_ACE_YEAR));
        }

        public enum AppropMode
        {
            SearchByCode = 1,
            SearchByTerm = 2
        }

        public enum InputType
        {
            YearlyOnly = 0,
            Monthly = 1,
        }

        protected unsafe TModelProperties* m_MPConfig;
        protected unsafe RawRecordAx* m_InternalRef;

        public unsafe int FirstYear
        {
            get { return Module1.TModelProperties_GetFirstYear(m_MPConfig); }
            set
            {
                Module1.TModelProperties_SetFirstYear(m_MPConfig, value);
                GC.KeepAlive(this);
            }
        }

        public unsafe int LastYear
        {
            get { return Module1.TModelProperties_GetLastYear(m_MPConfig); }
            set
            {
                Module1.TModelProperties_SetLastYear(m_MPConfig, value);
                GC.KeepAlive(this);
            }
        }

        public unsafe InputType PhasingType
        {
            set
            {
                // Passes the enum's number to the native type, so YearlyOnly (0) and Monthly (1)
                // become the native values with the same numbers.
                Module1.TModelProperties_SetInputType(m_MPConfig, (TModelProperties.TInputType)value);
                GC.KeepAlive(this);
            }
        }

        public unsafe int FirstMonthlyYear
        {
            set
            {
                Module1.TModelProperties_SetFirstMonthlyYear(m_MPConfig, value);
                GC.KeepAlive(this);
            }
        }

        public unsafe int LastMonthlyYear
        {
            set
            {
                Module1.TModelProperties_SetLastMonthlyYear(m_MPConfig, value);
                GC.KeepAlive(this);
            }
        }

        public int NumYears
        {
            // Assigning NumYears has no effect; the value is discarded.
            set { }
        }

        public unsafe int DefaultCaseID
        {
            set
            {
                // DefaultCaseID is stored natively as the summary case ID.
                Module1.TModelProperties_SetSummaryCaseID(m_MPConfig, value);
                GC.KeepAlive(this);
            }
        }

        public unsafe int BaselineCaseID
        {
            set
            {
                Module1.TModelProperties_SetBaselineCaseID(m_MPConfig, value);
                GC.KeepAlive(this);
            }
        }

        public unsafe AppropMode SearchMode
        {
            set
            {
                // Only SearchByTerm selects string search. Any other value, including SearchByCode
                // or an undefined number, selects smByRate.
                if (value == AppropMode.SearchByTerm)
                {
                    Module1.TModelProperties_SetSearchBy(m_MPConfig, TICEInflator.TSearchMode.smByString);
                }
                else
                {
                    Module1.TModelProperties_SetSearchBy(m_MPConfig, TICEInflator.TSearchMode.smByRate);
                }
                GC.KeepAlive(this);
            }
        }

        #region Format Table Creator

        public String GetUnitsString(Units Unit)
        {
            // The string starts from Currency and adds a one-letter suffix. With Currency "$",
            // Thousands gives "$K" and Millions gives "$M". Any other unit gives the currency
            // symbol alone.
            String UnitsString = Currency;
            if (Unit == Units.Thousands)
                UnitsString += "K";
            else if (Unit == Units.Millions)
                UnitsString += "M";
            else if (Unit == Units.Billions)
                UnitsString += "B";

            return (UnitsString);
        }

        public Units ParseUnits(String unitsString)
        {
            if (!String.IsNullOrWhiteSpace(unitsString))
            {
                // Strips the currency symbol from both ends. char.Parse throws if Currency is not
                // exactly one character.
                unitsString = unitsString.Trim(char.Parse(Currency));

                // The first remaining character is passed to the native lookup, or 0 if only the
                // symbol was given. For example, "$M" passes 'M', while "$" passes 0.
                var unit = unitsString.Length > 0 ? (sbyte)unitsString[0] : (sbyte)0;
                var res = (Units)Module1.ModelProperties_GetUnitsFromChar(unit);
                GC.KeepAlive(this);

                return res;
            }

            GC.KeepAlive(this);
            // A null, empty or all-whitespace string returns UseSessionSetting without calling
            // native code.
            return (Units.UseSessionSetting);
        }
        #endregion

        #region IDisposable Members

        /// <summary>
        /// Lets this method's exception handling apply to corrupted-state exceptions raised by
        /// native code, so the finally still reaches base.Dispose.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                try
                {
                    // Native resources are released before the base class disposes, and the
                    // finally runs base.Dispose even if ReleaseNative throws.
                    ReleaseNative();
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            else
            {
                base.Dispose(disposing);
            }
        }
        #endregion
    }
}
