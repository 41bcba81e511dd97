using System;
using System.Collections.Generic;
using System.Linq;

namespace GalvaNo
{
    public class Version
    {
        public int Major { get; set; }
        public int Minor { get; set; }
        public int Build { get; set; }
        public int Revision { get; set; }
        public string VersionString { get; set; }

        public Version()
        {
            Clear();
        }

        private void Clear()
        {
            Major = 0;
            Minor = 0;
            Build = 0;
            Revision = 0;
            VersionString = "";
        }

        public void FromString(string versionStr)
        {
            // Null input, like a wrong part count, returns without changing any field, so earlier
            // values are kept rather than cleared.
            if (versionStr == null)
            {
                return; // Empty version - can't really do much
            }

            List<string> versionParts = versionStr.Split(new char[] { ',' }).ToList();  // Split version info

            // Check that the version has the correct components  
            if (versionParts.Count != 4)
            {
                return; // Invalid version type, can't do much here
            }

            try
            {
                this.Major = Convert.ToInt32(versionParts[0]);
                this.Minor = Convert.ToInt32(versionParts[1]);
                this.Build = Convert.ToInt32(versionParts[2]);
                this.Revision = Convert.ToInt32(versionParts[3]);
                this.VersionString = versionStr;
            }
            catch
            {
                // Any part that is not an int or is out of int range resets everything, including
                // parts already assigned: "1,2,x,4" ends as 0,0,0,0 with an empty VersionString.
                Clear();
            }
        }

        /// <summary>
        /// True until FromString succeeds, since only a full parse sets VersionString.
        /// </summary>
        public bool IsEmptyBuild()
        {
            if (this.VersionString.Length == 0)
            {
                return true;
            }
            return false;
        }

        // Compare two versions and return 1 if a is bigger than b (newer), 
        // -1 if a is smaller than b (older) and 0 if the versions are the same (exactly)
        public static int Compare(Version a, Version b)
        {
            // A null version orders before any non-null one, and two nulls are equal. Fields are
            // compared in the order Major, Minor, Build, Revision, so 1,10,0,0 is newer than
            // 1,9,9,9. VersionString is ignored, so an unparsed version equals a parsed "0,0,0,0".
            if (a == null && b == null)
            {
                return 0;
            }
            else if (a != null && b == null)
            {
                return 1;
            }
            else if (a == null && b != null)
            {
                return -1;
            }
            else
            {
                // Check major version
                if (a.Major > b.Major)
                {
                    return 1;
                }
                else if (a.Major == b.Major)
                {
                    // Check minor version
                    if (a.Minor > b.Minor)
                    {
                        return 1;
                    }
                    else if (a.Minor == b.Minor)
                    {
                        // Check build version
                        if (a.Build > b.Build)
                        {
                            return 1;
                        }
                        else if (a.Build == b.Build)
                        {
                            // Check revision version
                            if (a.Revision > b.Revision)
                            {
                                return 1;
                            }
                            else if (a.Revision == b.Revision)
                            {
                                return 0;
                            }
                            else
                            {
                                return -1;  // a is less than b
                            }
                        }
                        else
                        {
                            return -1;  // a is less than b
                        }
                    }
                    else
                    {
                        return -1;  // a is less than b
                    }
                }
                else
                {
                    return -1; // a is less than b
                }
            }
        }
    }
}
