/*
 * Installs and removes an Excel add-in registration for the current user. Install first checks the
 * .NET Framework release number and the VSTO runtime version recorded under HKEY_LOCAL_MACHINE. It
 * then makes sure the per-user Excel Addins key exists, copies the source directory tree to the
 * target directory, and writes the add-in's Description, FriendlyName, LoadBehavior and Manifest
 * values pointing at the target. Remove deletes that same add-in key. The source and target
 * directories are instance state, set through SetSrcDir and SetTargetDir before Install, and both
 * public operations catch every exception and return its text instead of throwing.
 */
using System;
using System.IO;
using System.Collections.Generic;
using Microsoft.Win32;

namespace TpXlInstaller
{
    public class BusLogic
    {
        /// <summary>
        /// Suffix shared by the registry key name, the friendly name and the manifest file name;
        /// changing it makes Remove look for a different key, so keys written under an earlier
        /// suffix are left in place.
        /// </summary>
        private const string _version = "_16_4";

        /// <summary>
        /// Name of the per-user subkey under StartKey; it is matched case-insensitively against
        /// existing subkeys on both install and removal.
        /// </summary>
        private const string KeyName = "TruePlanningXLAddin" + _version;

        private const string Description = "Description";

        private const string DescVal = "Excel Add-in from Example Software Inc. for TruePlanning";

        private const string FriendlyName = "FriendlyName";

        private const string FNameVal = "TruePlanningXLAddin" + _version;

        private const string LoadBehavior = "LoadBehavior";

        /// <summary>
        /// Stored through SetValue with RegistryValueKind.DWord, so the value lands in the registry
        /// as an integer rather than a floating-point number.
        /// </summary>
        private const double LBVal = 3.0;

        private const string Manifest = "Manifest";

        /// <summary>
        /// The Manifest value is built as ManifestPre, then the target directory, then a backslash
        /// if needed, then ManifestPost; see AddRegistryEntries.
        /// </summary>
        private const string ManifestPre = "file:///";

        private const string ManifestPost = "TruePlanningXLAddin" + _version + ".vsto|vstolocal";

        /// <summary>
        /// Opened under HKEY_CURRENT_USER, so registration applies only to the user running the
        /// installer; StartKeyParent is its parent and is used only when Addins must be created.
        /// </summary>
        private const string StartKey = @"SOFTWARE\Microsoft\Office\Excel\Addins";

        private const string StartKeyParent = @"SOFTWARE\Microsoft\Office\Excel\";

        private const string CpuTypeKey = @"HARDWARE\DESCRIPTION\System\CentralProcessor\0";

        private const string VSTOVersion64bit = @"SOFTWARE\WOW6432Node\Microsoft\VSTO Runtime Setup";

        private const string VSTOVersion32bit = @"SOFTWARE\Microsoft\VSTO Runtime Setup";

        private const string CpuIdentifierSubKey = "Identifier";

        /// <summary>
        /// The four VSTO runtime locations read by ValidVSTOVersionFound: the v4 and v4R keys under
        /// both the native and the Wow6432Node views of HKEY_LOCAL_MACHINE.
        /// </summary>
        private const string VSTO32LocOne = @"SOFTWARE\Microsoft\VSTO Runtime Setup\v4";

        private const string VSTO32LocTwo = @"SOFTWARE\Microsoft\VSTO Runtime Setup\v4R";

        private const string VSTO64LocOne = @"SOFTWARE\Wow6432Node\Microsoft\VSTO Runtime Setup\v4";

        private const string VSTO64LocTwo = @"SOFTWARE\Wow6432Node\Microsoft\VSTO Runtime Setup\v4R";

        private const string VSTOVersion = "Version";

        /// <summary>
        /// Default returned by GetValue when a Version or Release value is missing; callers either
        /// compare against it or fail to parse it, so a missing value counts as not installed.
        /// </summary>
        private const string VSTONotFound = "NOTFOUND";

        /// <summary>
        /// Compared with the third dot-separated part of the VSTO version only, not with the whole
        /// version string.
        /// </summary>
        private const int VSTOMinVersion = 50903;

        private const string VSTODownload = "https://www.microsoft.com/en-us/download/details.aspx?id=48217";

        private const string DotNetSubkey = @"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full";

        /// <summary>
        /// Lower bound for the integer Release value under DotNetSubkey; Install rejects any
        /// machine whose Release is below it or absent.
        /// </summary>
        private const int MinDotNetVersion = 379893;

        private const string SqlLibName = "SQLite.Interop.dll";

        private const string SqlLib64Name = "SQLite.Interop_64.dll";

        /// <summary>
        /// Directory whose whole tree is copied on Install; set through SetSrcDir and must be
        /// non-empty.
        /// </summary>
        private string srcDir;

        /// <summary>
        /// Install destination and the directory written into the Manifest value; when it equals
        /// srcDir as a string, no copy is made.
        /// </summary>
        private string targetDir;

        public void SetSrcDir(string srdDirStr)
        {
            this.srcDir = srdDirStr;
        }

        public void SetTargetDir(string tgtDirStr)
        {
            this.targetDir = tgtDirStr;
        }

        /// <summary>
        /// Runs the install steps in a fixed order and stops at the first that throws: .NET check,
        /// VSTO check, creating the Addins key, directory validation, copy, registry values.
        /// Because the Addins key is created before the directories are validated, a missing source
        /// or target still leaves that key behind. Returns a success message or the exception's
        /// full ToString text, including its stack trace.
        /// </summary>
        public string Install(bool Is64)
        {
            string msg = string.Empty;
            try
            {
                if (DotNETVersionNewEnough() == false)
                {
                    throw new Exception("TruePlanningXL requires a minimum of .NET 4.5.2. Earlier versions of .NET are no longer supported by Microsoft. Please upgrade to .NET 4.5.2 or later.");
                }

                int validVSTOVersion = ValidVSTOVersionFound();
                // Zero means none of the four registry locations produced a parsable three-part
                // version.
                if (validVSTOVersion == 0)
                {
                    throw new Exception(string.Format("Microsoft Visual Studio Tools for Office (VSTO) does not appear to be installed. It is needed to run TruePlanningXL. A copy of it can be downloaded from: {0}", VSTODownload));
                }
                else if (validVSTOVersion < VSTOMinVersion)
                {
                    throw new Exception(string.Format("The currently installed version of Microsoft Visual Studio Tools for Office: {0} is out of date. Please install the latest version which can be downloaded from {1}", validVSTOVersion, VSTODownload));
                }

                CreateRegistryLocationForExcelAddIn();

                if (string.IsNullOrEmpty(this.srcDir))
                {
                    throw new Exception("Please provide a Source Directory");
                }

                if (string.IsNullOrEmpty(this.targetDir))
                {
                    throw new Exception("Please provide a Target Directory");
                }
                else if (this.srcDir != this.targetDir)
                {
                    // The comparison is exact and case-sensitive on the raw strings; only an
                    // identical string skips the copy.
                    this.DirectoryCopy(this.srcDir, this.targetDir, true);
                }

                // Reached only when the copy succeeded or was skipped, so a failed copy writes no
                // new registry values.
                this.AddRegistryEntries(this.targetDir);
                msg = "TruePlanningXL installed successfully";
            }
            catch (Exception ex)
            {
                msg = ex.ToString();
            }

            return msg;
        }

        /// <summary>
        /// Deletes only the add-in key for the current _version suffix. A missing Addins key is
        /// reported on the console rather than thrown, so this still returns the success message.
        /// </summary>
        public string Remove()
        {
            string msg = string.Empty;
            try
            {
                this.RemoveRegistryEntries();
                msg = "TruePlanningXL removed successfully";
            }
            catch (Exception ex)
            {
                msg = ex.ToString();
            }

            return msg;
        }

        public int ValidVSTOVersionFound()
        {
            string vsto3264 = "";
            string vsto32C4 = "";
            string vsto6464 = "";
            string vsto64C4 = "";
            RegistryKey vstoKey = null;
            // Keys are opened read-only; a missing key leaves the matching string empty.
            vstoKey = Registry.LocalMachine.OpenSubKey(VSTO32LocOne, false);
            if (vstoKey != null)
            {
                string vstoVersion = vstoKey.GetValue(VSTOVersion, VSTONotFound).ToString();
                if (!string.IsNullOrEmpty(vstoVersion))
                {
                    vsto3264 = vstoVersion;
                }
            }

            vstoKey = Registry.LocalMachine.OpenSubKey(VSTO32LocTwo, false);
            if (vstoKey != null)
            {
                string vstoVersion = vstoKey.GetValue(VSTOVersion, VSTONotFound).ToString();
                if (!string.IsNullOrEmpty(vstoVersion))
                {
                    vsto32C4 = vstoVersion;
                }
            }

            vstoKey = Registry.LocalMachine.OpenSubKey(VSTO64LocOne, false);
            if (vstoKey != null)
            {
                string vstoVersion = vstoKey.GetValue(VSTOVersion, VSTONotFound).ToString();
                if (!string.IsNullOrEmpty(vstoVersion))
                {
                    vsto6464 = vstoVersion;
                }
            }

            vstoKey = Registry.LocalMachine.OpenSubKey(VSTO64LocTwo, false);
            if (vstoKey != null)
            {
                string vstoVersion = vstoKey.GetValue(VSTOVersion, VSTONotFound).ToString();
                if (!string.IsNullOrEmpty(vstoVersion))
                {
                    vsto64C4 = vstoVersion;
                }
            }

            // Each of the four blocks below applies the same rule and keeps a running maximum, so
            // their order does not change the result.
            int foundVersion = 0;
            if (!string.IsNullOrEmpty(vsto3264) && vsto3264 != VSTONotFound)
            {
                string[] verSpl = vsto3264.Split('.');
                if (verSpl.Length == 3)
                {
                    int ver = 0;
                    if (int.TryParse(verSpl[2], out ver))
                    {
                        if (ver > foundVersion)
                        {
                            foundVersion = ver;
                        }
                    }
                }
            }

            if (!string.IsNullOrEmpty(vsto32C4) && vsto32C4 != VSTONotFound)
            {
                string[] verSpl = vsto32C4.Split('.');
                if (verSpl.Length == 3)
                {
                    int ver = 0;
                    if (int.TryParse(verSpl[2], out ver))
                    {
                        if (ver > foundVersion)
                        {
                            foundVersion = ver;
                        }
                    }
                }
            }

            if (!string.IsNullOrEmpty(vsto6464) && vsto6464 != VSTONotFound)
            {
                string[] verSpl = vsto6464.Split('.');
                if (verSpl.Length == 3)
                {
                    int ver = 0;
                    if (int.TryParse(verSpl[2], out ver))
                    {
                        if (ver > foundVersion)
                        {
                            foundVersion = ver;
                        }
                    }
                }
            }

            if (!string.IsNullOrEmpty(vsto64C4) && vsto64C4 != VSTONotFound)
            {
                string[] verSpl = vsto64C4.Split('.');
                if (verSpl.Length == 3)
                {
                    int ver = 0;
                    if (int.TryParse(verSpl[2], out ver))
                    {
                        if (ver > foundVersion)
                        {
                            foundVersion = ver;
                        }
                    }
                }
            }

            return foundVersion;
        }

        /// <summary>
        /// Recursively copies every file from sourceDirName into destDirName, overwriting existing
        /// files and creating destination folders as needed. Throws DirectoryNotFoundException when
        /// the source is missing, which Install turns into its returned message.
        /// </summary>
        private void DirectoryCopy(string sourceDirName, string destDirName, bool copySubDirs)
        {
            // Get the subdirectories for the specified directory.
            DirectoryInfo dir = new DirectoryInfo(sourceDirName);

            if (!dir.Exists)
            {
                throw new DirectoryNotFoundException(
                    "Source directory does not exist or could not be found: "
                    + sourceDirName);
            }

            // Subdirectories are listed before anything is created in the destination, and are
            // recursed into only after this level's files are copied.
            DirectoryInfo[] dirs = dir.GetDirectories();

            // If the destination directory doesn't exist, create it.
            if (!Directory.Exists(destDirName))
            {
                Directory.CreateDirectory(destDirName);
            }

            FileInfo[] files = dir.GetFiles();
            foreach (FileInfo file in files)
            {
                string tempPath = Path.Combine(destDirName, file.Name);
                // The true argument overwrites files already present at the target.
                file.CopyTo(tempPath, true);
            }

            // Clear the read-only attribute on the files in the destination.
            DirectoryInfo di2 = new DirectoryInfo(destDirName);
            // This pass covers every file in the destination folder, including files that were
            // already there and not copied from the source, so all of them lose the read-only
            // flag.
            FileInfo[] fi2 = di2.GetFiles();
            foreach (FileInfo fi in fi2)
            {
                File.SetAttributes(fi.FullName, File.GetAttributes(fi.FullName) & ~FileAttributes.ReadOnly);
            }

            // If copying subdirectories, copy them and their contents to new location.
            if (copySubDirs)
            {
                foreach (DirectoryInfo subdir in dirs)
                {
                    string tempPath = Path.Combine(destDirName, subdir.Name);
                    // copySubDirs is passed down unchanged, so the whole tree is copied when
                    // Install passes true.
                    this.DirectoryCopy(subdir.FullName, tempPath, copySubDirs);
                }
            }
        }

        /// <summary>
        /// Opens the existing add-in key or creates it, then overwrites its four values; running it
        /// twice leaves one key holding the latest values. Throws when the Addins key cannot be
        /// opened for writing.
        /// </summary>
        private void AddRegistryEntries(string manifestPath)
        {
            RegistryKey subKey = Registry.CurrentUser.OpenSubKey(StartKey, true);

            if (subKey == null)
            {
                throw new Exception(string.Format("{0} Registry key not found, cannot install TruePlanningXL", StartKey));
            }

            string[] addInList = subKey.GetSubKeyNames();

            bool found = false;
            for (int i = 0; i < addInList.Length; ++i)
            {
                // Case-insensitive match, so an existing key differing only in case is reused
                // rather than duplicated.
                if (string.Equals(addInList[i], KeyName, StringComparison.OrdinalIgnoreCase))
                {
                    found = true;
                }
            }
            RegistryKey newKey = null;
            if (found)
            {
                string tempStr = StartKey + "\\" + KeyName;
                newKey = Registry.CurrentUser.OpenSubKey(tempStr, true);
            }
            else
            {
                newKey = subKey.CreateSubKey(KeyName, RegistryKeyPermissionCheck.ReadWriteSubTree);
            }

            newKey.SetValue(Description, DescVal);
            newKey.SetValue(FriendlyName, FNameVal);
            newKey.SetValue(LoadBehavior, LBVal, RegistryValueKind.DWord);

            string manifestAddr = ManifestPre + manifestPath;
            if (!manifestPath.EndsWith(@"\"))
            {
                manifestAddr += @"\";
            }

            manifestAddr += ManifestPost;
            newKey.SetValue(Manifest, manifestAddr);
        }

        /// <summary>
        /// Uses the same case-insensitive lookup as AddRegistryEntries and deletes the key only
        /// when found, so a second removal does nothing.
        /// </summary>
        private void RemoveRegistryEntries()
        {
            RegistryKey subKey = Registry.CurrentUser.OpenSubKey(StartKey, true);
            if (subKey == null)
            {
                System.Console.WriteLine(string.Format("{0} not found", StartKey));
                return;
            }

            string[] addInList = subKey.GetSubKeyNames();
            bool found = false;
            for (int i = 0; i < addInList.Length; ++i)
            {
                if (string.Equals(addInList[i], KeyName, StringComparison.OrdinalIgnoreCase))
                {
                    found = true;
                }
            }

            if (found)
            {
                subKey.DeleteSubKey(KeyName);
            }
        }

        /// <summary>
        /// Returns true only when the Release value under DotNetSubkey parses as an integer at or
        /// above MinDotNetVersion. A missing key, a missing value (which yields the NOTFOUND
        /// default) or a non-numeric value all give false.
        /// </summary>
        private bool DotNETVersionNewEnough()
        {
            bool newEnough = false;
            RegistryKey dotNetKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(DotNetSubkey, false);
            if (dotNetKey != null)
            {
                object dotNetValue = dotNetKey.GetValue("Release", VSTONotFound);
                if (dotNetValue != null)
                {
                    string strDotNetVerInstalled = dotNetValue.ToString();
                    int dotNetVerInstalled = 0;

                    if (int.TryParse(strDotNetVerInstalled, out dotNetVerInstalled) == true)
                    {
                        if (dotNetVerInstalled >= MinDotNetVersion)
                        {
                            newEnough = true;
                        }
                    }
                }
            }

            return newEnough;
        }

        /// <summary>
        /// Ensures HKEY_CURRENT_USER\StartKey exists before AddRegistryEntries opens it. When
        /// Addins is absent it is created under StartKeyParent. If that parent is missing, or
        /// creation fails for any reason, a message naming the required path is thrown and the
        /// original exception is discarded.
        /// </summary>
        private void CreateRegistryLocationForExcelAddIn()
        {
            RegistryKey subKey = Registry.CurrentUser.OpenSubKey(StartKey, true);
            if (subKey == null)
            {
                RegistryKey parentSubKey = Registry.CurrentUser.OpenSubKey(StartKeyParent, true);
                if (parentSubKey == null)
                {
                    throw new Exception(string.Format("TruePlanningXL requires the following path in the registry to install, please ensure the following path exists: HKEY_CURRENT_USER\\{0}\\", StartKeyParent));
                }

                try
                {
                    parentSubKey.CreateSubKey("Addins");
                }
                catch
                {
                    throw new Exception(string.Format("TruePlanningXL requires the following path in the registry to install, please ensure the following path exists: HKEY_CURRENT_USER\\{0}\\", StartKey));
                }
            }
        }
    }
}
