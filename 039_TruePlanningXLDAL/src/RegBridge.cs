using System;
using System.IO;
using Microsoft.Win32;
using TruePlanningXLDomain;

namespace TruePlanningXLDAL
{
    /// <summary>
    /// Reads the cost tool's and the add-in's settings from the registry, under the keys that
    /// TPMidApp and the installer use.
    /// </summary>
    public class RegBridge : IRegBridge
    {
        private string curTPVersion;

        public RegBridge(string tpVersion)
        {
            curTPVersion = tpVersion;
        }

        public string GetTPInstallationLocation(string tpVersion)
        {
            foreach (string key in new[] { Constants.RegPRICESubKey, Constants.RegPRICESubKeyWow })
            {
                object val = Registry.GetValue(@"HKEY_LOCAL_MACHINE\" + key + Constants.RegBridge_PathSeparator + tpVersion, Constants.RegTPInstallDirKeyName, null);
                if (val != null)
                {
                    return val.ToString();
                }
            }
            return string.Empty;
        }

        public string GetCURegValue(string keyName, string keyId, string defaultValue)
        {
            var memval = Registry.GetValue(Constants.RegBridge_RegCU + keyName, keyId, defaultValue);
            if (memval == null)
            {
                return defaultValue;
            }
            return memval.ToString();
        }

        /// <summary>
        /// The installer's Manifest value, "file:///dir\TruePlanningXLAddin_16_4.vsto|vstolocal",
        /// without its prefix, file name and suffix; without it, the folder of this assembly.
        /// </summary>
        public string GetCleanTruePlaningXLInstallDir()
        {
            string manifest = GetCURegValue(@"SOFTWARE\Microsoft\Office\Excel\Addins\TruePlanningXLAddin" + Constants._version,
                TPMidShared.Constants.SharedRegKeyIdToAddin, TPMidShared.Constants.SharedRegNoVal);
            if (manifest == TPMidShared.Constants.SharedRegNoVal)
            {
                return Path.GetDirectoryName(new Uri(typeof(RegBridge).Assembly.CodeBase).LocalPath);
            }
            return manifest.Replace("file:///", "").Replace("|vstolocal", "").Replace(Constants.RegBridge_AddInName, "").TrimEnd('\\');
        }

        public string GetTPAppDataDirectory()
        {
            string retVal = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            if (string.IsNullOrEmpty(retVal) || string.IsNullOrEmpty(curTPVersion))
            {
                throw new Exception(Constants.RegBridge_NoAppDataErr);
            }
            // A registry AppDataPath, when present, replaces the roaming AppData root.
            string memVal = GetCURegValue(GetTPKey(), TPMidShared.Constants.SharedTPAppDataRegKey, TPMidShared.Constants.SharedRegNoVal);
            if (memVal != TPMidShared.Constants.SharedRegNoVal)
            {
                retVal = memVal;
            }
            return Path.Combine(Path.Combine(retVal, curTPVersion), TPMidShared.Constants.SharedTPXLAppDataSubDir);
        }

        public void UpdateCountryEscData(string countryName, string escName)
        {
            string key = Constants.RegBridge_RegCU + GetTPKey() + Constants.RegBridge_PathSeparator + Constants.RegBridge_TPClientTruePlannerKey;
            Registry.SetValue(key, Constants.RegBridge_DefaultCountryKey, countryName);
            Registry.SetValue(key, Constants.RegBridge_DefaultEscalationKey, escName);
        }

        /// <summary>
        /// The HelpDir value of the version key, or the Help folder of the install directory.
        /// </summary>
        public string GetHelpURL(string appName)
        {
            string helpDir = GetCURegValue(GetTPKey(), "HelpDir", Path.Combine(GetCleanTruePlaningXLInstallDir(), "Help"));
            return new Uri(Path.Combine(helpDir, appName + ".htm")).AbsoluteUri;
        }

        /// <summary>
        /// A missing value counts as "1", as in TPMidApp, so both ends open the pipe alike.
        /// </summary>
        public bool GetNamedPipeAsyncValue()
        {
            string keyName = GetTPKey() + Constants.RegBridge_PathSeparator + Constants.RegBridge_TPClientTruePlannerKey;
            return GetCURegValue(keyName, TPMidShared.Constants.SharedTPNamedPipeAsyncRegKey, "1") == "1";
        }

        private string GetTPKey()
        {
            return @"SOFTWARE\PRICE Systems\" + curTPVersion;
        }
    }
}
