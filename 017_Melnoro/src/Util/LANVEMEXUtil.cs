using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace Melnoro.Util
{
    /// <summary>Small helpers the plug-in classes share.</summary>
    public static class LANVEMEXUtil
    {
        /// <summary>True when both names lead to the same file (case and form of the path aside).</summary>
        public static bool sameFile(string a, string b)
        {
            if (a == null || b == null)
                return false;
            return string.Equals(Path.GetFullPath(a), Path.GetFullPath(b), StringComparison.OrdinalIgnoreCase);
        }

        public static double ParseDouble(string value)
        {
            return double.Parse(value, NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        public static long ParseInt64(string value)
        {
            return long.Parse(value, NumberStyles.Integer, CultureInfo.InvariantCulture);
        }
    }

    /// <summary>A file dialog filter built from description and pattern pairs.</summary>
    [Serializable]
    public class LANVEMEXFileFilter
    {
        private readonly List<string> _parts = new List<string>();

        public void add(string description, string pattern)
        {
            _parts.Add(description + " (" + pattern + ")|" + pattern);
        }

        public static explicit operator string(LANVEMEXFileFilter filter)
        {
            return string.Join("|", filter._parts.ToArray());
        }
    }

    /// <summary>An error with a title, shown to the user by show().</summary>
    [Serializable]
    public class LANVEMEXException : Exception
    {
        public string title;

        public LANVEMEXException(string title, string message) : base(message)
        {
            this.title = title;
        }

        public void show()
        {
            MessageBox.Show(Message, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }
}

namespace Melnoro.PlugIn
{
    using System.IO;
    using System.Reflection;

    public static class LANVEMEXPlugInUtilities
    {
        /// <summary>The folder that holds this framework.</summary>
        public static string getAssemblyPath()
        {
            return getAssemblyPath(Assembly.GetExecutingAssembly());
        }

        /// <summary>The folder that holds the given assembly.</summary>
        public static string getAssemblyPath(Assembly assembly)
        {
            return Path.GetDirectoryName(assembly.Location);
        }

        /// <summary>Creates a new empty file prefix&lt;n&gt;extension in the folder and returns it.</summary>
        public static FileInfo createTempFileName(DirectoryInfo directory, string prefix, string extension)
        {
            for (int i = 0; ; i++)
            {
                var file = new FileInfo(Path.Combine(directory.FullName, prefix + i + extension));
                if (!file.Exists)
                {
                    file.Create().Close();
                    return file;
                }
            }
        }
    }
}
