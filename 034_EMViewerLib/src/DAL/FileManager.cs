/*
 * Works out where a window-location XML file lives for the current user. GetWindowLocationFilePath
 * starts from the roaming application-data folder, lets a per-user registry value read through
 * GetRegValueCU replace that base, then appends two fixed subfolders and one of two file names.
 * When the default variant is requested and its file is missing, the method creates the folder and
 * writes the supplied text before returning the path.
 */
using System;
using System.IO;
using Microsoft.Win32;
using EMViewerLib.Domain;

namespace EMViewerLib.DAL
{
    public class FileManager:IFileManager
    {
        public const string TPTopRegPath = @"SOFTWARE\PRICE Systems";
        public const string RegBridge_PathSeparator = "\\";
        public const string TPMapperDir = "TrueMapper";
        public const string TPAppDataRegKey = "AppDataPath";
        public const string RegBridge_RegCU = @"HKEY_CURRENT_USER\";
        public const string RegNoVal = "NoVal";
        public const string TMWindowsLocationFile = "TMWindowsLocation.xml";
        public const string PRICETMWindowsLocationFile = "PriceTMWindowsLocation.xml";

        public static string GetWindowLocationFilePath(bool isPriceDefault, string priceDefaultLocation)
        {
            string tpRegKeyName = "TruePlanning_16_4";
            string dirPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);

            //first look for TruePlanning
            if (!string.IsNullOrEmpty(dirPath) && !string.IsNullOrEmpty(tpRegKeyName))
            {
                // Without a registry override the result is the application-data folder, then the
                // key-name folder, then the mapper folder, then the chosen file.
                dirPath = Path.Combine(dirPath, tpRegKeyName);
                dirPath = Path.Combine(dirPath, TPMapperDir);
            }
            else
            {
                // Thrown only when GetFolderPath yields an empty string, since the key name is a
                // non-empty literal.
                throw new Exception("Unable to locate the AppData directory.");
            }

            // lets see if there is a registry location
            string regPath = TPTopRegPath + RegBridge_PathSeparator
                + tpRegKeyName;

            string regVal = GetRegValueCU(regPath, TPAppDataRegKey);
            if (regVal != RegNoVal)
            {
                // A registry value replaces the base folder entirely, and the same two subfolders
                // are still appended beneath it.
                dirPath = regVal;
                dirPath = Path.Combine(dirPath, tpRegKeyName);
                dirPath = Path.Combine(dirPath, TPMapperDir);
            }
                if (isPriceDefault)
                    dirPath = Path.Combine(dirPath, PRICETMWindowsLocationFile);
                else
                    dirPath = Path.Combine(dirPath, TMWindowsLocationFile);
            //at this point we have the dir path

            if (isPriceDefault && !File.Exists(dirPath))
            {
                string currDir = Path.GetDirectoryName(dirPath);

                if (!Directory.Exists(currDir))
                    Directory.CreateDirectory(currDir);

                // Only the default file is seeded, with priceDefaultLocation as its whole content;
                // the other file's path is returned whether or not the file exists.
                File.WriteAllText(dirPath, priceDefaultLocation);
            }
            return dirPath; ;
        }

        /// <summary>
        /// Reads keyName under HKEY_CURRENT_USER and returns "NoVal" when the value is absent; a
        /// missing key makes Registry.GetValue return null, which is also returned as "NoVal".
        /// </summary>
        public static string GetRegValueCU(string keyName, string keyId)
        {
            string path = RegBridge_RegCU + keyName;
            object val = Registry.GetValue(path, keyId, RegNoVal);
            return val == null ? RegNoVal : val.ToString();
        }
    }
}
