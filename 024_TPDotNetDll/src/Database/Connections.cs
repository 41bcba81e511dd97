/*
 * Opens a SQLite database file kept under the application's data folder and keeps the live
 * connection for callers. SwitchConnection closes any earlier connection, builds the file path and
 * connection string from the database name, then opens it. The connection, string and path
 * properties expose the result. The ApplicationInfo built once in the constructor from the
 * executing assembly supplies the version numbers and folder used on every switch.
 */
using System;
using System.Reflection;
using System.Data.SQLite;
using Microsoft.Win32;

namespace TPDotNetDll.Database
{
    // Represents connections
    public class Connections
    {
        /// <summary>
        /// Set true only after Open succeeds and false when opening throws; ClearConnectionInfo
        /// leaves it as it was.
        /// </summary>
        private bool _isValid;

        private string _connectionString = string.Empty;

        private SQLiteConnection _sqliteConnection;

        private string _sqliteDBFile = "";
        private ApplicationInfo _applicationInfo;

        public string ConnectionString
        {
            get
            {
                return _connectionString;
            }
        }

        public bool IsValid
        {
            get
            {
                return _isValid;
            }
        }

        public string SQLiteDBFile
        {
            get
            {
                return _sqliteDBFile;
            }
        }

        public SQLiteConnection Connection
        {
            get
            {
                return _sqliteConnection;
            }
        }

        public Connections()
        {
            _applicationInfo = new ApplicationInfo( Assembly.GetExecutingAssembly() );
        }

        /// <summary>
        /// Returns true on success; a failed open throws rather than returning false, so the false
        /// value is seen only through IsValid afterwards.
        /// </summary>
        public bool SwitchConnection(string dbName)
        {
            ClearConnectionInfo();

            SetConnectionInfo(dbName);
            OpenConnection();

            return _isValid;
        }

        public void ClearConnectionInfo()
        {
            _connectionString = "";

            // Closing and dropping the old connection first means a switch does not keep the
            // previous database open.
            if (_sqliteConnection != null)
            {
                _sqliteConnection.Close();
                _sqliteConnection = null;
            }
        }

        private void SetConnectionInfo(string dbName)
        {
            var regLoc = @"Software\TorsaNo\TruePlanning_" + _applicationInfo.MajorVersion + @"_" + _applicationInfo.MinorVersion;
            RegistryKey regVal = Registry.CurrentUser.OpenSubKey(regLoc);
            // regVal is null when the key is missing, and GetValue returns the empty default when
            // the AppDataPath value is absent.
            object regGetVal = regVal?.GetValue("AppDataPath", "");

            string appDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            
            if (regGetVal != null && regGetVal.ToString() != "")
            {
                string strConProp = regGetVal.ToString();
            }

            // The database name is used both as a folder and as the file inside it: dbName
            // "Plan.db" gives <app data path>\Plan.db\Plan.db.
            _sqliteDBFile = System.IO.Path.Combine(_applicationInfo.GetApplicationInAppDataPath(), dbName, dbName);
            _connectionString = "DataSource = " + _sqliteDBFile;
        }

        /// <summary>
        /// True only for a non-null string with at least one non-whitespace character; null, "" and
        /// "   " give false.
        /// </summary>
        private bool IsValidString(string str)
        {
            var isValid = true;

            if (string.IsNullOrEmpty(str))
            {
                isValid = false;
            }
            else if (str.Trim().Length == 0)
            {
                isValid = false;
            }

            return isValid;
        }

        private void OpenConnection()
        {
            try
            {
                _sqliteConnection = new SQLiteConnection(_connectionString);
                _sqliteConnection.Open();

                _isValid = true;    
            }
            catch (Exception e)
            {
                _isValid = false;
                // Only the message is carried into the new exception.
                throw new Exception(e.Message);
            }
        }
    }
}
