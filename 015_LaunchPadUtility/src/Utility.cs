using System.Linq;
using System.Security.Cryptography;

namespace LaunchPadUtility
{
    /// <summary>
    /// Shared helpers for building and splitting launch strings. Delimiter separates the four
    /// Command fields read from the XML.
    /// </summary>
    public class Utility
    {
        public const string Delimiter = "~!~";

        /// <summary>
        /// Wraps a string in quotes, adding only the missing ends. An empty string throws because
        /// First and Last need at least one character.
        /// </summary>
        public static string AddQuotes(string str)
        {
            string tmpStr = str;
            
            // Check whether string starts with a quote already
            if (str.First<char>() != '\"')
            {
                // The string does not start with a quote so we need to
                // add one
                tmpStr = "\"" + str;
            }

            // Now check if string ends with a quote already
            if (str.Last<char>() != '\"')
            {
                // The string does not end with a quote so we need to
                // add one
                tmpStr += "\"";
            }

            return tmpStr;
        }
    }
}
