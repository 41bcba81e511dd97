using System;
using System.Globalization;

namespace EMViewerLib.Domain
{
    public static class Utility
    {
        /// <summary>
        /// The separator of keys and fiscal-year values, the one the map file's readers split on.
        /// </summary>
        public static string GetDelimiter()
        {
            return LaunchPadUtility.Utility.Delimiter;
        }

        /// <summary>
        /// Keys of the view models' environment settings (the window passes the last three).
        /// </summary>
        public static string GetCurrencySymbolStr() { return "CurrencySymbol"; }
        public static string GetShowZeroActsStr() { return "ShowZeroActs"; }
        public static string GetSuspendGridUpdateStr() { return "SuspendGridUpdate"; }
        public static string GetLogStr() { return "Log"; }

        /// <summary>
        /// A value read from the cost tool as text, numbers in the invariant culture.
        /// </summary>
        public static string GetStr(object value)
        {
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Drops trailing ".0" levels of a WBS id, so "1.2.0.0" becomes "1.2".
        /// </summary>
        public static string RemoveEndingZeros(string wbsId)
        {
            while (wbsId.EndsWith(".0")) wbsId = wbsId.Substring(0, wbsId.Length - 2);
            return wbsId;
        }
    }
}
