using System;
using System.Collections.Generic;

namespace CommandLineParser
{
    /// <summary>
    /// Splits a command line into switches: "-C name" gives C = name; a switch with no
    /// value after it, such as "-p", gives an empty value. Words that follow no switch, such as the
    /// command itself, are not switches and are left out.
    /// </summary>
    public class Arguments
    {
        public Dictionary<string, string> Parameters { get; } = new Dictionary<string, string>();

        public Arguments(string[] args)
        {
            string key = null;
            foreach (string arg in args)
            {
                if (arg.Length > 1 && arg[0] == '-')
                {
                    key = arg.Substring(1);
                    Parameters[key] = "";
                }
                else if (key != null)
                {
                    Parameters[key] = arg;
                    key = null;
                }
            }
        }

        /// <summary>
        /// Checks the switches against a getopt-style list ("C:o:p": C and o take a value, p does
        /// not) and prints each fault. A switch that takes a value must have left a non-blank one in
        /// argProperties, under the name acceptedArgs gives it.
        /// </summary>
        public bool IsValidParameters(string acceptedArgList, Dictionary<string, string> argProperties, Dictionary<string, string> acceptedArgs)
        {
            bool valid = true;
            foreach (string key in Parameters.Keys)
            {
                int at = key.Length == 1 ? acceptedArgList.IndexOf(key[0]) : -1;
                if (at < 0 || key[0] == ':')
                {
                    Console.WriteLine("Invalid switch -{0}", key);
                    valid = false;
                }
                else if (at + 1 < acceptedArgList.Length && acceptedArgList[at + 1] == ':'
                         && string.IsNullOrWhiteSpace(argProperties[acceptedArgs[key]]))
                {
                    Console.WriteLine("Switch -{0} needs a value ({1})", key, acceptedArgs[key]);
                    valid = false;
                }
            }
            return valid;
        }
    }
}
