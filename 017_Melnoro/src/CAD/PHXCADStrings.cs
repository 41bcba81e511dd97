using System;

namespace Melnoro.CAD
{
    public class PHXCADStrings
    {
        private string _toolName;

        public PHXCADStrings(string toolName)
        {
            _toolName = toolName;
        }

        public string form(string msg)
        {
            return form(msg, null, null, null);
        }
        public string form(string msg, string arg1)
        {
            return form(msg, arg1, null, null);
        }
        public string form(string msg, string arg1, string arg2)
        {
            return form(msg, arg1, arg2, null);
        }
        /// <summary>
        /// $CAD becomes the tool name and literal backslash-n pairs become newlines. Each non-null
        /// argument then fills the next remaining %s, so a null arg1 lets arg2 take the first slot.
        /// Example: "$CAD: %s missing" with tool X and "a.prt" gives "X: a.prt missing".
        /// </summary>
        public string form(string msg, string arg1, string arg2, string arg3)
        {
            msg = msg.Replace("$CAD", _toolName);
            msg = msg.Replace("\\n", "\n");
            if (arg1 != null)
                msg = _substitute(msg, "%s", arg1);
            if (arg2 != null)
                msg = _substitute(msg, "%s", arg2);
            if (arg3 != null)
                msg = _substitute(msg, "%s", arg3);
            return msg;
        }

        private string _substitute(string str,
            string oldStr, string newStr)
        {
            // Replaces only the first occurrence. The fixed skip of 2 characters matches the
            // length of "%s", the only marker passed in.
            int pos = str.IndexOf(oldStr);
            if (pos >= 0)
            {
                string left = str.Substring(0, pos);
                string right = str.Substring(pos + 2);
                str = left + newStr + right;
            }
            return str;
        }
    }
}
