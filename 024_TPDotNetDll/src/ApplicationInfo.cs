/*
 * Collects facts about an assembly and about the per-user registry settings of its application:
 * file name, description, version parts, title, build number, country code, install folder and
 * help URL. The constructor runs SetDefaultValues once. That method reads the file version
 * resource first, then opens a current-user key whose path is built from the major and minor
 * version, so the registry lookups rely on the version fields already being set. The other methods
 * build names and paths from this stored state, and GetHelpUrl adds a topic to the help URL worked
 * out at load.
 */
using Microsoft.Win32;

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace TPDotNetDll
{
    public class ApplicationInfo
    {
        /// <summary>
        /// Set by SetDefaultValues from the assembly's file location; stays null when the
        /// constructor received a null assembly.
        /// </summary>
        private FileVersionInfo m_fileVersionInfo;

        private uint m_countryCode;
        private string m_name = string.Empty;
        private string m_fileName = string.Empty;
        private string m_description = string.Empty;
        private string m_majorVersion = string.Empty;
        private string m_minorVersion = string.Empty;
        private string m_title = string.Empty;
        private string m_buildNumber = string.Empty;
        private string m_installDir = string.Empty;
        private string m_website = string.Empty;
        private string m_helpUrl = string.Empty;

        /// <summary>
        /// Country codes accepted from the registry; GetCountryCode replaces any other parsed value
        /// with 1033.
        /// </summary>
        private HashSet<uint> m_supportedCountryCodeHashSet = new HashSet<uint> { 1033, 33801, 2052 };

        public ApplicationInfo(Assembly assembly)
        {
            // With a null assembly, every string field stays empty and the country code stays
            // zero; SetDefaultValues can still be called later.
            if (assembly == null) { return; }
            SetDefaultValues(assembly);
        }

        #region Properties

        public string Name => m_name;
        public string FileName => m_fileName;
        public string Description => m_description;
        public string MajorVersion => m_majorVersion;
        public string MinorVersion => m_minorVersion;
        public FileVersionInfo FileVersionInfo => m_fileVersionInfo;

        public string Title
        {
            get { return m_title; }
            set { m_title = value; }
        }

        public string BuildNumber
        {
            get { return m_buildNumber; }
            set { m_buildNumber = value; }
        }

        public uint CountryCode => m_countryCode;

        public string InstallDir => m_installDir;

        public string Website => m_website;

        /// <summary>
        /// With no app name the bare help URL is returned; otherwise a '#cshid=' fragment names the
        /// topic, so 'Main' gives the URL followed by '#cshid=Main'.
        /// </summary>
        public string GetHelpUrl(string appName)
        {
            if (string.IsNullOrEmpty(appName))
            {
                return m_helpUrl;
            }
            else
            {
                return m_helpUrl + "#cshid=" + appName;
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Order matters here. The version parts are set before GetCountryCode, GetInstallDir and
        /// GetHelpURL, because each of these builds the registry key path from them. The country
        /// code is set before GetHelpURL, because its fallback help folder includes that code. The
        /// method throws if GetHelpURL finds no application key.
        /// </summary>
        public void SetDefaultValues(Assembly assembly)
        {
            m_fileVersionInfo = GetFileVersionInfo(assembly);
            m_name = assembly.GetName().Name;
            m_fileName = m_fileVersionInfo.FileName;
            m_description = m_fileVersionInfo.FileDescription;
            m_majorVersion = m_fileVersionInfo.FileMajorPart.ToString();
            m_minorVersion = m_fileVersionInfo.FileMinorPart.ToString();
            // For example, comments 'Suite' with file version 2.1.x.y give the title 'Suite 2.1'.
            m_title = m_fileVersionInfo.Comments + " " + m_majorVersion + "." + m_minorVersion;
            m_buildNumber = m_fileVersionInfo.ProductVersion.Replace(".", ",");
            m_countryCode = GetCountryCode();
            m_installDir = GetInstallDir(assembly);
            m_website = "www.estimator.example";
            m_helpUrl = GetHelpURL(assembly);
        }

        private FileVersionInfo GetFileVersionInfo(Assembly assembly)
        {
            var fileVersionInfo = FileVersionInfo.GetVersionInfo(assembly.Location);
            return fileVersionInfo;
        }

        public string GetTruePlanningName()
        {
            // Version 2.1 yields a name ending in '_2_1'; GetApplicationInAppDataPath uses it as
            // the folder name under the app data path.
            return "TruePlanning_" + m_majorVersion + "_" + m_minorVersion;
        }

        public string GetVersion()
        {
            return m_fileVersionInfo.FileVersion.Replace(".", ",");
        }

        public string GetHKCUClientKeyPath()
        {
            // Current-user path that GetCountryCode, GetInstallDir and GetHelpURL open read-only;
            // GetAppDataPath builds the same string itself.
            return @"Software\PRICE Systems\TruePlanning_" + m_majorVersion + "_" + m_minorVersion;
        }

        public string GetApplicationInAppDataPath()
        {
            return Path.Combine(GetAppDataPath(), GetTruePlanningName());
        }

        private uint GetCountryCode()
        {
            var registryKeyPath = GetHKCUClientKeyPath();
            var countryCode = (uint)1033;
            var applicationRegistryKey = Registry.CurrentUser.OpenSubKey(registryKeyPath, false);
            if (applicationRegistryKey != null)
            {
                // A missing CountryCode value reads as "1033". Text that does not parse keeps
                // 1033, and so does a parsed code outside the supported set; a missing key also
                // gives 1033.
                if (uint.TryParse(applicationRegistryKey.GetValue("CountryCode", "1033").ToString(), out uint result))
                {
                    if (!m_supportedCountryCodeHashSet.Contains(result))
                    {
                        countryCode = 1033;
                    }
                    else
                    {
                        countryCode = result;
                    }
                }
            }
            return countryCode;
        }

        private string GetInstallDir(Assembly assembly)
        {
            var installDir = string.Empty;
            var applicationRegistryKey = Registry.CurrentUser.OpenSubKey(GetHKCUClientKeyPath(), false);
            if (applicationRegistryKey != null)
            {
                // Empty when the value is missing; the code then falls back to the folder of the
                // assembly's CodeBase URL, converted to a local path.
                installDir = (string)applicationRegistryKey.GetValue("InstallDir", "");
            }
            if (installDir == "")
            {
                installDir = Path.GetDirectoryName(new Uri(assembly.CodeBase).LocalPath);
            }
            return installDir;
        }

        private string GetHelpURL(Assembly assembly)
        {
            string helpDir = string.Empty;

            string clientKey = GetHKCUClientKeyPath();

			RegistryKey rk = Registry.CurrentUser.OpenSubKey(clientKey, false);
			// Unlike the other lookups, a missing application key is an error here, so
			// SetDefaultValues throws without it.
			if (rk == null)
				throw new Exception("Invalid help registry!");

			// we have the folder for country-dependent help
			helpDir = (string)rk.GetValue("HelpDir", "");
			if (helpDir == "")
			{
				// Fallback folder: the assembly folder, then the country code, then Help, for
				// example '...\bin\2052\Help'.
				helpDir = Path.GetDirectoryName(new Uri(assembly.CodeBase).LocalPath) + "\\" + m_countryCode.ToString() + "\\Help";
			}

			// the drive letter is replaced with "$" for network access to the local machine
			string path_part1 = Path.GetPathRoot(helpDir);
			// For 'D:\Apps\Help' the root is 'D:\' and the rest is 'Apps\Help', so the URL path on
			// the local host begins 'D$\Apps\Help' before the fixed page path is appended.
			string path_part2 = helpDir.Substring(path_part1.Length);

			return @"file://127.0.0.1/" + path_part1.Replace(":", "$") + "" + path_part2 + @"\TruePlanner\TruePlanner.htm";
		}

		private string GetAppDataPath()
		{
			var applicationRegistryPath = @"Software\PRICE Systems\TruePlanning_" + m_majorVersion + "_" + m_minorVersion;
			var applicationRegistryKey = Registry.CurrentUser.OpenSubKey(applicationRegistryPath);
			// A non-empty AppDataPath value overrides the user's roaming application data folder.
			var appData = applicationRegistryKey.GetValue("AppDataPath", "");
			string atPath;

			if (appData != null && appData.ToString() != "")
				atPath = appData.ToString();
			else
			{
				atPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
			}

			return atPath;
		}
		#endregion Methods
	}
}
