/*
 * Loads, holds and saves the user's application options in the current user's registry hive, and
 * exposes the user-editable ones to a property grid through category, display-name and converter
 * attributes. The constructor calls SetDefaultValues, which builds the version-specific root key
 * paths and then runs one loader per section under a Workspace key; each of these loaders creates
 * a missing key seeded with the field's default, or reads a stored value into the field. Property
 * setters for decimals and the grid setting raise a flag in a shared string-keyed dictionary,
 * which ApplyChanges turns into events before resetting it. Save, UpdateTrendlines and the
 * recent-document methods write fields back to the same keys the loaders created, and they return
 * quietly when a key has gone missing. Window geometry lives in a dictionary of four mutable
 * entries that Forms fills and that the form properties and the load/save window methods read or
 * change.
 */
using Krypton.Toolkit;
using Microsoft.Win32;
using Serilog.Events;
using SpreadsheetGear;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Xml;
using System.Xml.Linq;
using TPDotNetDll.Output;
using Trendline;

namespace EvroRix
{
    public class AppOptions
    {
        #region Member Variables

        #region Basic Registry/Configuration File Path

        /// <summary>
        /// Registry path, relative to HKEY_CURRENT_USER, under which this application keeps its own
        /// Workspace settings; SetDefaultValues sets it, and every loader and save method builds
        /// its key path on it.
        /// </summary>
        string m_tfRootKeyPath = string.Empty;
        /// <summary>
        /// Registry path of the client key that the prototype flags are read from; it is opened
        /// read-only and is never created here.
        /// </summary>
        string m_tpRootKeyPath = string.Empty;

        /// <summary>
        /// Database connection settings; Validate copies their validity into IsValid.
        /// </summary>
        TPDotNetDll.Database.Connections m_connections = new TPDotNetDll.Database.Connections();

        /// <summary>
        /// The version of the config file (only incremented for config files 
        /// that actually change)
        /// </summary>
        int m_priceConfigFileVersion = 5;

        /// <summary>
        /// Default configuration file beside the executable; BaseDirectory normally ends with a
        /// directory separator, so none is added before the file name.
        /// </summary>
        string m_priceConfigFileName = AppDomain.CurrentDomain.BaseDirectory + "Config.xml";
        /// <summary>
        /// Per-user configuration file in the Documents folder; here the separator is added by hand
        /// because GetFolderPath returns the folder without a trailing one.
        /// </summary>
        string m_myConfigFileName = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\" + "MyConfig.xml";

        //Save the x, y position of both form sizes in a dictionary so that they can be loaded/saved via our functions
        Dictionary<FormSizeAndPositionEnum, FormSizeAndPosition> m_formSizeAndPositionDict = new Dictionary<FormSizeAndPositionEnum, FormSizeAndPosition>();
        #endregion

        #region Data Formatting Member Variables
        // ------------------ Data Formatting ------------------ //
        uint m_decimal = 3;
        #endregion

        #region Data Grid Settings
        /// <summary>
        /// Default is true, and it stays in use only when the DataGridSetting key has no
        /// HideEmptyColumns value yet; in that case this value is written to the registry.
        /// </summary>
        bool m_hideEmptyColumns = true;
        #endregion

        #region Pallette Member Variables
        // ------------------ Pallette Setting ------------------ //
        string m_currentPallette = "Office 2010 Blue";
        #endregion

        #region User Machine Member Variables
        // ------------------ Config File Settings ------------------ //
        /// <summary>
        /// Users machine actually store the version that is read on the user's machine
        /// </summary>
        int m_priceConfigFileVersionOnUserMachine = -1;
        #endregion

        #region Broadcast Option Variables
        // ------------------------- Broadcast Option ----------------------- //
        /// <summary>
        /// We use this dictionary to determine which options have changed
        /// </summary>
        Dictionary<string, bool> m_brocastOptionChangedDict = new Dictionary<string, bool>();
        #endregion

        /// <summary>
        /// The four prototype flags below are reset to false in SetDefaultValues and become true
        /// only when their registry value exists and converts to true; they are exposed through
        /// getters only.
        /// </summary>
        bool m_batchFindingCreation = false;

        bool m_autoUpdateFindings = false;

        bool m_ignoreAllowedZeroOnFindingData = false;

        bool m_createCostObjectFindingOnly = false;

        /// <summary>
        /// Drives the logging level chosen in ApplyChanges: true lowers the minimum level to Debug,
        /// false raises it above Fatal.
        /// </summary>
        bool m_turnOnLog = false;

        /// <summary>
        /// Stored under Workspace\CopySetting as CurrentCopyMode; GetCopyMode maps it to a
        /// DataGridView clipboard mode and CurrentCopyMode maps it to the display text used in the
        /// grid.
        /// </summary>
        GlobalDefinitions.CopyMode m_copyMode = GlobalDefinitions.CopyMode.Copy;

        #region Trendline Member Variables
        /// <summary>
        /// Visibility per trendline type, keyed by TrendLineType and stored under
        /// Workspace\Trendlines with the enum name as value name; Trendlines rebuilds it and
        /// TrendlinesSave writes it back.
        /// </summary>
        Dictionary<TrendLineType, bool> m_trendlineShowDict = new Dictionary<TrendLineType, bool>();
        #endregion

        #region Recent Document 
        /// <summary>
        /// Recent document paths, newest first; AddRecentDocument caps its length at
        /// GlobalDefinitions.RecentDocNum and every change is written to the registry at once.
        /// </summary>
        List<string> m_recentDocumentList = new List<string>();
        #endregion

        #region Copy Settings
        /// <summary>
        /// Paste setting for activity and resource multipliers, stored as CopyActResMultipliers
        /// under the CopySetting key.
        /// </summary>
        bool m_copyActResMultipliers = false;
        #endregion

        #endregion

        #region Locale
        /// <summary>
        /// Default locale code, which CountryCodeReg also falls back to when the stored code is not
        /// in the supported set.
        /// </summary>
        int m_countryCode = 1033;
        #endregion

        #region Constructor
        /// <summary>
        /// Building an instance reads the registry and creates any missing keys, so the settings
        /// are loaded as soon as the object exists.
        /// </summary>
        public AppOptions()
        {
            SetDefaultValues();
        }
        #endregion

        #region Set Default Value
        /// <summary>
        /// Can be called again to reload from the registry: the lists and dictionaries are cleared
        /// before refilling, so a second run adds no duplicates. Fields such as m_decimal,
        /// m_hideEmptyColumns and m_copyMode are not reset here, so when their registry value is
        /// absent the current in-memory value is written back instead of the initializer default.
        /// </summary>
        public void SetDefaultValues()
        {
            // IsValid stays false until Validate runs after the options are loaded.
            m_isValid = false;

            // reset value
            m_batchFindingCreation = false;
            // Resetting m_turnOnLog here matters because LogSwitch writes this field into the
            // registry when the TurnOnLog value is missing, so a reload then stores false rather
            // than an earlier in-memory choice.
            m_autoUpdateFindings = false;
            m_ignoreAllowedZeroOnFindingData = false;
            m_createCostObjectFindingOnly = false;
            m_turnOnLog = false;

            // load value from registry
            m_tfRootKeyPath = GetTFRootKeyPath();
            // Both root paths must be set before any loader below runs, because each section path
            // is built by appending to m_tfRootKeyPath and the prototype flags are read from
            // m_tpRootKeyPath.
            m_tpRootKeyPath = GetTPRootKeyPath();

            // EvroRix path (for our own settings)
            if (Registry.CurrentUser.OpenSubKey(m_tfRootKeyPath, true) == null)
                Registry.CurrentUser.CreateSubKey(m_tfRootKeyPath);

            // The Workspace key is created here so that every section loader below can open or
            // create its own subkey under an existing parent.
            string workspaceKeyPath = m_tfRootKeyPath + "\\Workspace";
            if (Registry.CurrentUser.OpenSubKey(workspaceKeyPath, true) == null)
                Registry.CurrentUser.CreateSubKey(workspaceKeyPath);

            // --------------- Forms Options ------------ //
            string formKeyPath = workspaceKeyPath + "\\Forms";
            // Fills the four window size and position entries; the form properties index the
            // dictionary directly and would throw if this had not run.
            Forms(formKeyPath);

            // ---------------- Data Format -------------- //
            string dataFormatKeyPath = workspaceKeyPath + "\\DataFormat";
            // Loads the number of decimals, or seeds the registry with the current value of 3 on
            // first run.
            DataFormat(dataFormatKeyPath);

            // ---------------- Data Grid Setting ---------- //
            string dataGridSettingKeyPath = workspaceKeyPath + "\\DataGridSetting";
            // Loads the hide-empty-columns flag or writes the default true.
            DataGridSetting(dataGridSettingKeyPath);

            // ---------------- Config File ------------------ //
            string configFileKeyPath = workspaceKeyPath + "\\ConfigFile";
            // Reads the config file version recorded on this machine; on the very first run only
            // the key is seeded and the in-memory value stays -1.
            ConfigFile(configFileKeyPath);

            // ------------------ Recent Documents ------------ //
            string recentDocumentsKeyPath = workspaceKeyPath + "\\RecentDocuments";
            // Reads every stored recent document path into m_recentDocumentList.
            RecentDocuments(recentDocumentsKeyPath);

            // -------------- Trendline Options -------------- //
            string trendlineKeyPath = workspaceKeyPath + "\\Trendlines";
            // Loads trendline visibility, rebuilding defaults when the stored set no longer
            // matches the valid trendline types.
            Trendlines(trendlineKeyPath);

            // -------------- Copy Options -------------- //
            string copySettingKeyPath = workspaceKeyPath + "\\CopySetting";
            // Loads copy mode and the multiplier paste flag, writing current values for any that
            // are missing.
            CopySetting(copySettingKeyPath);

            // These four lookups only read from the TP root; a missing key or value leaves the
            // flag false, and nothing is created.
            GetBatchFindingCreation(m_tpRootKeyPath);
            GetAutoUpdateFindings(m_tpRootKeyPath);
            GetIgnoreAllowedZeroOnFindingData(m_tpRootKeyPath);
            GetCreateCostObjectFindingOnly(m_tpRootKeyPath);

            // Get country code from registry
            CountryCodeReg();

            // ------------------ Log Switch ------------------ //
            string logSwitchKeyPath = workspaceKeyPath + "\\LogSwitch";
            // Loads the log switch last among the Workspace sections; its value is applied only
            // later, when ApplyChanges runs.
            LogSwitch(logSwitchKeyPath);

            // put an option into the brocast option changed
            m_brocastOptionChangedDict.Clear();
            // The dictionary is cleared first because Add throws on a key that already exists when
            // SetDefaultValues is run again. All three keys must be present, since ApplyChanges
            // reads each of them with the indexer, which throws KeyNotFoundException for a missing
            // key; this also drops any pending change flags.
            m_brocastOptionChangedDict.Add("DataFormat", false);
            m_brocastOptionChangedDict.Add("DataGridSetting", false);
            m_brocastOptionChangedDict.Add("PalletteSetting", false);
        }

        /// <summary>
        /// Uses the owner enum name as the last path part, so each owner value gets its own
        /// settings root; for example, owner EvroRix gives a path ending in \Client\EvroRix under
        /// the versioned client path.
        /// </summary>
        private string GetTFRootKeyPath()
        {
            const string clientKeyName = "Client";
            string applicationOwnerName = ApplicationSpace.Owner.ToString();
            return GetHKCUClientKeyPath() + "\\" + clientKeyName + "\\" + applicationOwnerName;
        }
        /// <summary>
        /// For any owner other than TruePlanning or EvroRixFixture the name is empty, so the
        /// path ends in a trailing backslash under the Client key.
        /// </summary>
        private string GetTPRootKeyPath()
        {
            const string clientKeyName = "Client";

            string applicationOwnerName = string.Empty;
            // Maps the two known owners to fixed folder names that differ from the enum names, so
            // these settings are read from another application's client key rather than from
            // m_tfRootKeyPath.
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                applicationOwnerName = "TruePlanner";
            }
            else if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRixFixture)
            {
                applicationOwnerName = "TruePlanningFixture";
            }

            return GetHKCUClientKeyPath() + "\\" + clientKeyName + "\\" + applicationOwnerName;
        }

        /// <summary>
        /// Includes the major and minor version, so a build with major 2 and minor 4 uses a key
        /// ending in _2_4, and settings saved by another major.minor version are neither read nor
        /// overwritten.
        /// </summary>
        private string GetHKCUClientKeyPath()
        {
            return @"Software\PRICE Systems\TruePlanning_" +
                    ApplicationSpace.ApplicationInfo.MajorVersion + "_" +
                    ApplicationSpace.ApplicationInfo.MinorVersion;
        }

        /// <summary>
        /// Builds four entries, current and default geometry for the main form and for the options
        /// form, each read from its own CurrentWindowSize, CurrentWindowPosition, DefaultWindowSize
        /// or DefaultWindowPosition subkey, which is created and seeded when missing.
        /// </summary>
        private void Forms(string keyPath)
        {
            // Clearing is needed because the Add calls below throw on duplicate keys when
            // SetDefaultValues runs a second time.
            m_formSizeAndPositionDict.Clear();

            if (Registry.CurrentUser.OpenSubKey(keyPath, true) == null)
                Registry.CurrentUser.CreateSubKey(keyPath);

            // --- MainForm --- //
            string mainFormKeyPath = keyPath + "\\MainForm";
            if (Registry.CurrentUser.OpenSubKey(mainFormKeyPath, true) == null)
                Registry.CurrentUser.CreateSubKey(mainFormKeyPath);

            //current
            string currentMainWindowSizeKeyPath = mainFormKeyPath + "\\CurrentWindowSize";
            // Opened writable; when the key is missing it is created and seeded with 1327 by 745
            // so that the reads below always find values.
            RegistryKey currentMainWindowSizeKey = Registry.CurrentUser.OpenSubKey(currentMainWindowSizeKeyPath, true);
            if (currentMainWindowSizeKey == null)
            {
                currentMainWindowSizeKey = Registry.CurrentUser.CreateSubKey(currentMainWindowSizeKeyPath);
                currentMainWindowSizeKey.SetValue("Width", 1327);
                currentMainWindowSizeKey.SetValue("Height", 745);
            }

            Size currentMainFormSize = new Size();
            // Convert.ToInt32 returns 0 for a null object, so a key that exists but lacks a Width
            // or Height value yields a size of 0 rather than an exception.
            currentMainFormSize.Width = Convert.ToInt32(currentMainWindowSizeKey.GetValue("Width"));
            currentMainFormSize.Height = Convert.ToInt32(currentMainWindowSizeKey.GetValue("Height"));

            string currentMainWindowPositionKeyPath = mainFormKeyPath + "\\CurrentWindowPosition";
            RegistryKey currentMainWindowPositionKey = Registry.CurrentUser.OpenSubKey(currentMainWindowPositionKeyPath, true);
            if (currentMainWindowPositionKey == null)
            {
                currentMainWindowPositionKey = Registry.CurrentUser.CreateSubKey(currentMainWindowPositionKeyPath);
                currentMainWindowPositionKey.SetValue("X", 0);
                currentMainWindowPositionKey.SetValue("Y", 0);
            }

            // Position defaults to the screen origin (0, 0) when the key is first created.
            Point currentMainFormPoint = new Point();
            currentMainFormPoint.X = Convert.ToInt32(currentMainWindowPositionKey.GetValue("X"));
            currentMainFormPoint.Y = Convert.ToInt32(currentMainWindowPositionKey.GetValue("Y"));

            FormSizeAndPosition currentMainFormInfo = new FormSizeAndPosition();
            currentMainFormInfo.Size = currentMainFormSize;
            currentMainFormInfo.Position = currentMainFormPoint;

            // Entries are FormSizeAndPosition objects, which the form properties later change in
            // place through the dictionary.
            m_formSizeAndPositionDict.Add(FormSizeAndPositionEnum.MainFormCurrent, currentMainFormInfo);


            //default
            string defaultMainWindowSizeKeyPath = mainFormKeyPath + "\\DefaultWindowSize";
            // The default geometry is stored separately from the current one, so
            // LoadDefaultWindowPositionAndSize can restore it after the user has moved or resized
            // the form; FormsSave never writes these default keys.
            RegistryKey defaultMainWindowSizeKey = Registry.CurrentUser.OpenSubKey(defaultMainWindowSizeKeyPath, true);
            if (defaultMainWindowSizeKey == null)
            {
                defaultMainWindowSizeKey = Registry.CurrentUser.CreateSubKey(defaultMainWindowSizeKeyPath);
                defaultMainWindowSizeKey.SetValue("Width", 1327);
                defaultMainWindowSizeKey.SetValue("Height", 745);
            }

            Size defaultMainFormSize = new Size();
            defaultMainFormSize.Width = Convert.ToInt32(defaultMainWindowSizeKey.GetValue("Width"));
            defaultMainFormSize.Height = Convert.ToInt32(defaultMainWindowSizeKey.GetValue("Height"));


            string defaultMainWindowPositionKeyPath = mainFormKeyPath + "\\DefaultWindowPosition";
            RegistryKey defaultMainWindowPositionKey = Registry.CurrentUser.OpenSubKey(defaultMainWindowPositionKeyPath, true);
            if (defaultMainWindowPositionKey == null)
            {
                defaultMainWindowPositionKey = Registry.CurrentUser.CreateSubKey(defaultMainWindowPositionKeyPath);
                defaultMainWindowPositionKey.SetValue("X", 0);
                defaultMainWindowPositionKey.SetValue("Y", 0);
            }

            Point defaultMainFormPoint = new Point();
            defaultMainFormPoint.X = Convert.ToInt32(defaultMainWindowPositionKey.GetValue("X"));
            defaultMainFormPoint.Y = Convert.ToInt32(defaultMainWindowPositionKey.GetValue("Y"));

            FormSizeAndPosition defaultMainFormInfo = new FormSizeAndPosition();
            defaultMainFormInfo.Size = defaultMainFormSize;
            defaultMainFormInfo.Position = defaultMainFormPoint;

            // After this Add the main form has both of its entries; the options form follows the
            // same four-step pattern with its own default size.
            m_formSizeAndPositionDict.Add(FormSizeAndPositionEnum.MainFormDefault, defaultMainFormInfo);




            // --- OptionsForm --- //
            string optionsFormKeyPath = keyPath + "\\OptionsForm";
            // The options form key is created on its own because its size and position subkeys are
            // created one by one below.
            if (Registry.CurrentUser.OpenSubKey(optionsFormKeyPath, true) == null)
                Registry.CurrentUser.CreateSubKey(optionsFormKeyPath);

            //current
            string currentOptionsWindowSizeKeyPath = optionsFormKeyPath + "\\CurrentWindowSize";
            RegistryKey currentOptionsWindowSizeKey = Registry.CurrentUser.OpenSubKey(currentOptionsWindowSizeKeyPath, true);
            if (currentOptionsWindowSizeKey == null)
            {
                currentOptionsWindowSizeKey = Registry.CurrentUser.CreateSubKey(currentOptionsWindowSizeKeyPath);
                // First-run size for the options form is 506 by 408, at position (0, 0) as set
                // further down.
                currentOptionsWindowSizeKey.SetValue("Width", 506);
                currentOptionsWindowSizeKey.SetValue("Height", 408);
            }

            Size currentOptionsFormSize = new Size();
            currentOptionsFormSize.Width = Convert.ToInt32(currentOptionsWindowSizeKey.GetValue("Width"));
            currentOptionsFormSize.Height = Convert.ToInt32(currentOptionsWindowSizeKey.GetValue("Height"));

            string currentOptionsWindowPositionKeyPath = optionsFormKeyPath + "\\CurrentWindowPosition";
            RegistryKey currentOptionsWindowPositionKey = Registry.CurrentUser.OpenSubKey(currentOptionsWindowPositionKeyPath, true);
            if (currentOptionsWindowPositionKey == null)
            {
                currentOptionsWindowPositionKey = Registry.CurrentUser.CreateSubKey(currentOptionsWindowPositionKeyPath);
                currentOptionsWindowPositionKey.SetValue("X", 0);
                currentOptionsWindowPositionKey.SetValue("Y", 0);
            }

            Point currentOptionsFormPoint = new Point();
            currentOptionsFormPoint.X = Convert.ToInt32(currentOptionsWindowPositionKey.GetValue("X"));
            currentOptionsFormPoint.Y = Convert.ToInt32(currentOptionsWindowPositionKey.GetValue("Y"));

            FormSizeAndPosition currentOptionsFormInfo = new FormSizeAndPosition();
            currentOptionsFormInfo.Size = currentOptionsFormSize;
            currentOptionsFormInfo.Position = currentOptionsFormPoint;

            // Current options form geometry; SaveCurrentWindowPositionAndSize updates this entry
            // and FormsSave persists it.
            m_formSizeAndPositionDict.Add(FormSizeAndPositionEnum.OptionsFormCurrent, currentOptionsFormInfo);

            //default
            string defaultOptionsWindowSizeKeyPath = optionsFormKeyPath + "\\DefaultWindowSize";
            RegistryKey defaultOptionsWindowSizeKey = Registry.CurrentUser.OpenSubKey(defaultOptionsWindowSizeKeyPath, true);
            if (defaultOptionsWindowSizeKey == null)
            {
                defaultOptionsWindowSizeKey = Registry.CurrentUser.CreateSubKey(defaultOptionsWindowSizeKeyPath);
                defaultOptionsWindowSizeKey.SetValue("Width", 506);
                defaultOptionsWindowSizeKey.SetValue("Height", 408);
            }

            Size defaultOptionsFormSize = new Size();
            defaultOptionsFormSize.Width = Convert.ToInt32(defaultOptionsWindowSizeKey.GetValue("Width"));
            defaultOptionsFormSize.Height = Convert.ToInt32(defaultOptionsWindowSizeKey.GetValue("Height"));

            string defaultOptionsWindowPositionKeyPath = optionsFormKeyPath + "\\DefaultWindowPosition";
            RegistryKey defaultOptionsWindowPositionKey = Registry.CurrentUser.OpenSubKey(defaultOptionsWindowPositionKeyPath, true);
            if (defaultOptionsWindowPositionKey == null)
            {
                defaultOptionsWindowPositionKey = Registry.CurrentUser.CreateSubKey(defaultOptionsWindowPositionKeyPath);
                defaultOptionsWindowPositionKey.SetValue("X", 0);
                defaultOptionsWindowPositionKey.SetValue("Y", 0);
            }

            Point defaultOptionsFormPoint = new Point();
            defaultOptionsFormPoint.X = Convert.ToInt32(defaultOptionsWindowPositionKey.GetValue("X"));
            defaultOptionsFormPoint.Y = Convert.ToInt32(defaultOptionsWindowPositionKey.GetValue("Y"));

            FormSizeAndPosition defaultOptionsFormInfo = new FormSizeAndPosition();
            defaultOptionsFormInfo.Size = defaultOptionsFormSize;
            defaultOptionsFormInfo.Position = defaultOptionsFormPoint;

            // After this the dictionary holds exactly four entries, one per
            // FormSizeAndPositionEnum value used in this class.
            m_formSizeAndPositionDict.Add(FormSizeAndPositionEnum.OptionsFormDefault, defaultOptionsFormInfo);
        }

        /// <summary>
        /// Three cases: a missing key is created and given the current m_decimal; a key without
        /// Decimal gets the current value written; otherwise the stored value replaces m_decimal,
        /// so a stored 2 makes Decimal return 2.
        /// </summary>
        private void DataFormat(string keyPath)
        {
            RegistryKey dataFormatKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (dataFormatKey == null)
            {
                dataFormatKey = Registry.CurrentUser.CreateSubKey(keyPath);
                dataFormatKey.SetValue("Decimal", m_decimal);
            }
            else
            {
                if (dataFormatKey.GetValue("Decimal") == null)
                {
                    dataFormatKey.SetValue("Decimal", m_decimal);
                }
                else
                {
                    // Convert.ToUInt32 converts the stored object, whether the registry returns it
                    // as a number or as text.
                    m_decimal = Convert.ToUInt32(dataFormatKey.GetValue("Decimal"));
                }
            }
        }

        /// <summary>
        /// Same three cases as DataFormat, for the HideEmptyColumns value.
        /// </summary>
        private void DataGridSetting(string keyPath)
        {
            RegistryKey dataGridSettingKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (dataGridSettingKey == null)
            {
                dataGridSettingKey = Registry.CurrentUser.CreateSubKey(keyPath);
                dataGridSettingKey.SetValue("HideEmptyColumns", m_hideEmptyColumns);
            }
            else
            {
                if (dataGridSettingKey.GetValue("HideEmptyColumns") == null)
                {
                    dataGridSettingKey.SetValue("HideEmptyColumns", m_hideEmptyColumns);
                }
                else
                {
                    // A bool passed to SetValue is stored as the text True or False, which
                    // Convert.ToBoolean parses back into the flag.
                    m_hideEmptyColumns = Convert.ToBoolean(dataGridSettingKey.GetValue("HideEmptyColumns"));
                }
            }
        }

        /// <summary>
        /// Same pattern as DataGridSetting for TurnOnLog; the value read here takes effect only in
        /// ApplyChanges.
        /// </summary>
        private void LogSwitch(string keyPath)
        {
            RegistryKey logSwitchKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (logSwitchKey == null)
            {
                logSwitchKey = Registry.CurrentUser.CreateSubKey(keyPath);
                logSwitchKey.SetValue("TurnOnLog", m_turnOnLog);
            }
            else
            {
                if (logSwitchKey.GetValue("TurnOnLog") == null)
                {
                    logSwitchKey.SetValue("TurnOnLog", m_turnOnLog);

                }
                else
                {
                    m_turnOnLog = Convert.ToBoolean(logSwitchKey.GetValue("TurnOnLog"));
                }
            }
        }

        /// <summary>
        /// On first run the key is created with m_priceConfigFileVersion, but
        /// m_priceConfigFileVersionOnUserMachine is not updated and stays -1; on later runs the
        /// stored value is read. For example, when a missing value has just been written as 5, the
        /// read that follows gives 5.
        /// </summary>
        private void ConfigFile(string keyPath)
        {
            RegistryKey configFileKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (configFileKey == null)
            {
                configFileKey = Registry.CurrentUser.CreateSubKey(keyPath);
                configFileKey.SetValue("PriceVersion", m_priceConfigFileVersion);
            }
            else
            {
                if (configFileKey.GetValue("PriceVersion") == null)
                {
                    configFileKey.SetValue("PriceVersion", m_priceConfigFileVersion);
                }
                // This read is reached whenever the key existed, including right after a missing
                // PriceVersion value was filled in, so GetValue is never null here.
                m_priceConfigFileVersionOnUserMachine = Convert.ToInt32(configFileKey.GetValue("PriceVersion").ToString());
            }
        }

        /// <summary>
        /// The list is cleared first so that a reload does not append to entries from an earlier
        /// load; a new key starts with an empty list.
        /// </summary>
        private void RecentDocuments(string keyPath)
        {
            m_recentDocumentList.Clear();
            RegistryKey recentDocumentsKey = Registry.CurrentUser.OpenSubKey(keyPath, true);

            if (recentDocumentsKey == null)
            {
                recentDocumentsKey = Registry.CurrentUser.CreateSubKey(keyPath);
            }
            else
            {
                // Every value under the key is taken as a path, whatever its name, and the list
                // order follows the order in which GetValueNames returns the names.
                foreach (string valueName in recentDocumentsKey.GetValueNames())
                {
                    m_recentDocumentList.Add(recentDocumentsKey.GetValue(valueName).ToString());
                }
            }

        }

        /// <summary>
        /// When the key is new, defaults come from CreateTrendlineShowDict and are written. When
        /// the number of stored values differs from the number of valid types, the defaults are
        /// rebuilt and written over the stored ones; otherwise each stored value is parsed into the
        /// dictionary.
        /// </summary>
        private void Trendlines(string keyPath)
        {
            m_trendlineShowDict.Clear();
            RegistryKey trendlinesKey = Registry.CurrentUser.OpenSubKey(keyPath, true);

            if (trendlinesKey == null)
            {
                trendlinesKey = Registry.CurrentUser.CreateSubKey(keyPath);
                CreateTrendlineShowDict();

                foreach (KeyValuePair<TrendLineType, bool> showDictValuePair in m_trendlineShowDict)
                {
                    trendlinesKey.SetValue(showDictValuePair.Key.ToString(), showDictValuePair.Value);
                }
            }
            else
            {
                string[] trendlineNames = trendlinesKey.GetValueNames();

                // Only the count is compared, so a stored set with the same number of names is
                // read as it is, and each name must then parse as a TrendLineType.
                if (trendlineNames.Count() != Globals.GetValidTrendlineTypes().Count)
                {
                    // In this case,we have new trendline and we neeed to restore the default value and save it to the registry
                    CreateTrendlineShowDict();

                    foreach (KeyValuePair<TrendLineType, bool> showDictValuePair in m_trendlineShowDict)
                    {
                        trendlinesKey.SetValue(showDictValuePair.Key.ToString(), showDictValuePair.Value);
                    }
                }
                else
                {
                    foreach (string name in trendlineNames)
                    {
                        // Enum.Parse throws ArgumentException for a value name that is not a
                        // TrendLineType member.
                        TrendLineType lineType = (TrendLineType)Enum.Parse(typeof(TrendLineType), name);
                        bool isShow = Convert.ToBoolean(trendlinesKey.GetValue(name));

                        m_trendlineShowDict.Add(lineType, isShow);
                    }
                }
            }
        }

        /// <summary>
        /// Handles two values under one key; each one is written from the current field when
        /// missing and read into the field when present.
        /// </summary>
        private void CopySetting(string keyPath)
        {
            RegistryKey copySettingKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (copySettingKey == null)
            {
                copySettingKey = Registry.CurrentUser.CreateSubKey(keyPath);
                copySettingKey.SetValue("CurrentCopyMode", m_copyMode.ToString());
                copySettingKey.SetValue("CopyActResMultipliers", m_copyActResMultipliers.ToString());
            }
            else
            {
                // Enum.Parse accepts the enum name written by ToString here and also a numeric
                // string.
                if (copySettingKey.GetValue("CurrentCopyMode") == null)
                    copySettingKey.SetValue("CurrentCopyMode", m_copyMode.ToString());
                else
                    m_copyMode = (GlobalDefinitions.CopyMode)Enum.Parse(typeof(GlobalDefinitions.CopyMode), copySettingKey.GetValue("CurrentCopyMode").ToString());

                // The flag is written as its ToString text, True or False, which Convert.ToBoolean
                // reads back.
                if (copySettingKey.GetValue("CopyActResMultipliers") == null)
                    copySettingKey.SetValue("CopyActResMultipliers", m_copyActResMultipliers.ToString());
                else
                    m_copyActResMultipliers = Convert.ToBoolean(copySettingKey.GetValue("CopyActResMultipliers").ToString());
            }
        }

        /// <summary>
        /// Opens the TP root read-only; the flag is true only when the key exists, holds
        /// PrototypeOption5, and that value converts to true, so a missing key leaves false.
        /// </summary>
        private void GetBatchFindingCreation(string keyPath)
        {
            RegistryKey key = Registry.CurrentUser.OpenSubKey(keyPath, false);

            if (key != null && key.GetValue("PrototypeOption5") != null)
                m_batchFindingCreation = Convert.ToBoolean(key.GetValue("PrototypeOption5"));
            else
                m_batchFindingCreation = false;
        }

        /// <summary>
        /// Same read-only lookup as GetBatchFindingCreation, using the PrototypeOption6 value.
        /// </summary>
        private void GetAutoUpdateFindings(string keyPath)
        {
            RegistryKey key = Registry.CurrentUser.OpenSubKey(keyPath, false);

            if (key != null && key.GetValue("PrototypeOption6") != null)
                m_autoUpdateFindings = Convert.ToBoolean(key.GetValue("PrototypeOption6"));
            else
                m_autoUpdateFindings = false;
        }

        /// <summary>
        /// Same read-only lookup, using the PrototypeOption8 value.
        /// </summary>
        private void GetIgnoreAllowedZeroOnFindingData(string keyPath)
        {
            RegistryKey key = Registry.CurrentUser.OpenSubKey(keyPath, false);

            if (key != null && key.GetValue("PrototypeOption8") != null)
                m_ignoreAllowedZeroOnFindingData = Convert.ToBoolean(key.GetValue("PrototypeOption8"));
            else
                m_ignoreAllowedZeroOnFindingData = false;
        }

        /// <summary>
        /// Same read-only lookup, using the PrototypeOption9 value.
        /// </summary>
        private void GetCreateCostObjectFindingOnly(string keyPath)
        {
            RegistryKey key = Registry.CurrentUser.OpenSubKey(keyPath, false);

            if (key != null && key.GetValue("PrototypeOption9") != null)
                m_createCostObjectFindingOnly = Convert.ToBoolean(key.GetValue("PrototypeOption9"));
            else
                m_createCostObjectFindingOnly = false;
        }

        /// <summary>
        /// Reads CountryCode from the version-specific client path itself, not from the owner
        /// subkey.
        /// </summary>
        private void CountryCodeReg()
        {
            string hkcuKeyPath = GetHKCUClientKeyPath();
            // Sets the default first, so it remains in effect when the client key does not exist.
            m_countryCode = 1033;
            RegistryKey countryKey = Registry.CurrentUser.OpenSubKey(hkcuKeyPath, false);

            // GetValue returns "1033" when the value is absent. For example, a stored 1031 is kept
            // only when SupportedCountryCodeHashSet contains it; otherwise the code reverts to
            // 1033.
            if (countryKey != null
                && int.TryParse(countryKey.GetValue("CountryCode", "1033").ToString(), out m_countryCode)
                && !GlobalDefinitions.SupportedCountryCodeHashSet.Contains(m_countryCode))
            {
                // If the country code retrieved is not in our supported list, switch to the default country (English)
                // No supported country Specific information to Display
                m_countryCode = 1033;
            }
        }

        #endregion

        #region Data Grid Settings
        /// <summary>
        /// OnOffConverter lets the property grid accept On and Off as well as the usual boolean
        /// text.
        /// </summary>
        [TypeConverter(typeof(OnOffConverter))]
        [Category("Data Grid Settings")]
        [DefaultValue(true)]
        [DisplayName("Hide Empty Columns")]
        public bool HideEmptyColumns
        {
            get
            {
                return m_hideEmptyColumns;
            }

            set
            {
                // The change flag is raised only on a real change, so setting the same value again
                // fires no DataGridSetting event in ApplyChanges.
                if (m_hideEmptyColumns != value)
                {
                    m_hideEmptyColumns = value;
                    // The flag stays true until ApplyChanges raises OnDataGridSettingChanged to a
                    // subscriber and then clears it.
                    m_brocastOptionChangedDict["DataGridSetting"] = true;
                }
            }
        }
        #endregion

        #region Data Formatting Properties
        // -------------------- Data Formatting --------------------- //
        [Category("Data Formatting")]
        [DefaultValue(true)]
        [DisplayName("Display Decimals")]
        [Description("This setting controls the decimal formatting of numbers shown in the various analytical windows (e.g. Distribution Finder, Dependency Finder, etc.)")]
        public uint Decimal
        {
            set
            {
                // Same change check as HideEmptyColumns, here raising the DataFormat flag.
                if (m_decimal != value)
                {
                    m_decimal = value;
                    m_brocastOptionChangedDict["DataFormat"] = true;
                }
            }
            get
            {
                return m_decimal;
            }
        }
        #endregion

        #region Log Switch
        [TypeConverter(typeof(OnOffConverter))]
        [Category("Log Settings")]
        [DefaultValue(false)]
        [DisplayName("Log File")]
        [Description("This setting controls whether the log is turned on. If enabled, a log file will be generated under the user’s “Documents” directory and in the following format: “EvroRixLog20220120.txt”. This log file will track any potential issues preventing use of the application.")]
        public bool Log
        {
            get
            {
                return m_turnOnLog;
            }

            set
            {
                // No change flag is raised; ApplyChanges sets the logging level from m_turnOnLog
                // every time it runs.
                m_turnOnLog = value;

            }
        }
        #endregion

        #region User Machine Properties
        // ------------------------- User Machine Settings ----------------------------- //

        [Category("Configuration Files")]
        [ReadOnly(true)]
        [DisplayName("Local Configuration File")]
        [Description("This configuration file contains all of the user’s settings associated with the EvroRix windows (location, size, etc.).")]
        public string MyConfigFileName
        {
            // Read-only in the grid; the path is fixed when the object is created.
            get { return m_myConfigFileName; }
        }
        #endregion

        #region Default Configuration File
        // ------------------------- Default Configuration Settings ------------------------//

        [Category("Configuration Files")]
        [ReadOnly(true)]
        [DisplayName("Default Configuration File")]
        [Description("This configuration file contains all the default settings associated with the EvroRix windows (location, size, etc.).")]
        public string PRICEConfigFileName
        {
            // Read-only; built from the application's base directory.
            get { return m_priceConfigFileName; }
        }
        #endregion

        #region Prototype Feature Options

        /// <summary>
        /// Hidden from the property grid; the value comes only from the registry, as read in
        /// GetBatchFindingCreation.
        /// </summary>
        [Browsable(false)]
        public bool BatchFindingCreation
        {
            get { return m_batchFindingCreation; }
        }

        [Browsable(false)]
        public bool AutoUpdateFindings
        {
            get { return m_autoUpdateFindings; }
        }

        [Browsable(false)]
        public bool IgnoreAllowedZeroOnFindingData
        {
            get { return m_ignoreAllowedZeroOnFindingData; }
        }

        [Browsable(false)]
        public bool CreateCostObjectFindingOnly
        {
            get { return m_createCostObjectFindingOnly; }
        }
        #endregion

        #region User Machine Properties
        /// <summary>
        /// Starts at -1 until a stored version is read; ConfigFileSave writes this value, so
        /// setting it and then calling Save makes the next run read the new version.
        /// </summary>
        [Browsable(false)]
        public int PRICEConfigFileVersionOnUserMachine
        {
            get { return m_priceConfigFileVersionOnUserMachine; }
            set { m_priceConfigFileVersionOnUserMachine = value; }
        }
        #endregion

        #region Recent Document List
        /// <summary>
        /// The setter replaces the list reference; it is written to the registry only after a later
        /// AddRecentDocument or RemoveRecentDocument.
        /// </summary>
        [Browsable(false)]
        public List<string> RecentDocumentList
        {
            get { return m_recentDocumentList; }
            set { m_recentDocumentList = value; }
        }
        #endregion

        #region Pallette Member Variables
        /// <summary>
        /// Current pallette name
        /// </summary>
        [Browsable(false)]
        [TypeConverter(typeof(PalletteNameConverter))]
        [Category("Pallette Settings")]
        public string CurrentPallette
        {
            // Getter only, so the grid cannot change the palette through this property; the value
            // stays at its initializer default.
            get { return m_currentPallette; }
        }

        /// <summary>
        /// Supplies the palette names as standard values; because GetStandardValuesExclusive is not
        /// overridden, a StringConverter still allows text outside the list.
        /// </summary>
        public class PalletteNameConverter : StringConverter
        {
            public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
            {
                return true;
            }

            public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
            {
                // The same array is returned on every call.
                return new StandardValuesCollection(palletteList);
            }

            string[] palletteList = new string[] {
                "Office 2010 Blue",
                "Office 2010 Silver",
                "Office 2010 Black",
                "Office 2007 Blue",
                "Office 2007 Silver",
                "Office 2007 Black",
                "Office 2003",
                "Sparkle - Blue",
                "Sparkle - Orange",
                "Sparkle - Purple",
                "System" };
        }
        #endregion

        #region Copy Settings
        /// <summary>
        /// The grid shows and edits the display text; the getter converts from the enum and the
        /// setter converts back.
        /// </summary>
        [TypeConverter(typeof(CopyModeConverter))]
        [Category("Copy Settings")]
        [DefaultValue("Copy Values and Headers")]
        [DisplayName("Cell Copy Mode")]
        [Description("Copy either only values from data cells or copy the values with the corresponding column headers.")]
        public string CurrentCopyMode
        {
            get
            {
                return CopyModeEnumToString(m_copyMode);
            }

            set
            {
                // Text that matches neither display string becomes CopyMode.Copy, as
                // StringToCopyModeEnum does.
                m_copyMode = StringToCopyModeEnum(value.ToString());
            }
        }

        [TypeConverter(typeof(OnOffConverter))]
        [Category("Copy Settings")]
        [DefaultValue(false)]
        [DisplayName("Paste Activity and Resource Multipliers")]
        [Description("This setting controls whether activity and resource multipliers are pasted with cost objects from TruePlanner.")]
        public bool CopyActResMultipliers
        {
            get
            {
                return m_copyActResMultipliers;
            }

            set
            {
                m_copyActResMultipliers = value;
            }
        }
        /// <summary>
        /// Builds the drop-down list from every CopyMode enum value, so each new enum member
        /// appears automatically, shown as empty text unless CopyModeEnumToString maps it.
        /// </summary>
        public class CopyModeConverter : StringConverter
        {
            public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
            {
                return true;
            }

            public override StandardValuesCollection GetStandardValues(
                ITypeDescriptorContext context)
            {
                // Enum.GetValues returns the members in order of their underlying values.
                Array values = Enum.GetValues(typeof(GlobalDefinitions.CopyMode));
                List<string> copyModeNameList = new List<string>();
                foreach (var item in values)
                {
                    copyModeNameList.Add(CopyModeEnumToString((GlobalDefinitions.CopyMode)item));
                }
                return new StandardValuesCollection(copyModeNameList);
            }
        }
        #endregion

        /// <summary>
        /// Accepts On and Off as input for boolean properties; other input, such as True or False,
        /// goes to the BooleanConverter base.
        /// </summary>
        public class OnOffConverter : BooleanConverter
        {
            string[] values = new string[] {
                "On",
                "Off"
            };

            public override object ConvertFrom(ITypeDescriptorContext context,
                        CultureInfo culture, object value)
            {
                string strValue = value as string;
                // The comparison is exact and case-sensitive, so on or OFF falls through to the
                // base converter.
                if (values[0] == strValue)
                    return true;
                else if (values[1] == strValue)
                    return false;
                else
                    return base.ConvertFrom(context, culture, value);
            }
        }

        #region is Valid

        /// <summary>
        /// False after SetDefaultValues until Validate sets it from the connection settings.
        /// </summary>
        bool m_isValid;

        [Browsable(false)]
        public bool IsValid
        {
            get { return m_isValid; }
            set { m_isValid = value; }
        }
        #endregion

        #region Configuration File

        /// <summary>
        /// The version this build expects; compare it with PRICEConfigFileVersionOnUserMachine to
        /// see whether the machine holds an older version.
        /// </summary>
        [Browsable(false)]
        public int PRICEConfigFileVersion
        {
            get
            {
                return m_priceConfigFileVersion;
            }
        }

        #endregion

        /// <summary>
        /// The setter replaces the dictionary; UpdateTrendlines must be called to persist it, and
        /// NumerOfShownTrendlines copes with a null value.
        /// </summary>
        [Browsable(false)]
        public Dictionary<TrendLineType, bool> TrendlineShowDict
        {
            get
            {
                return m_trendlineShowDict;
            }

            set
            {
                m_trendlineShowDict = value;
            }
        }

        #region Broadcast Option

        /// <summary>
        /// We use this dictionary to determine which options have changed
        /// </summary>
        [Browsable(false)]
        public Dictionary<string, bool> BrocastOptionChangedDict
        {
            // Callers get the live dictionary, so they can read and change the change flags that
            // ApplyChanges uses.
            get
            {
                return m_brocastOptionChangedDict;
            }
        }

        #endregion

        #region Forms Options

        /// <summary>
        /// Entries are changed in place through the dictionary indexer; this only compiles because
        /// FormSizeAndPosition is a class, so the change is stored in the entry itself.
        /// </summary>
        [Browsable(false)]
        public Point MainFormCurrentWindowPosition
        {
            get
            {
                return m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Position;
            }
            set
            {
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Position = value;
            }
        }

        [Browsable(false)]
        public Size MainFormCurrentWindowSize
        {
            get
            {
                return m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Size;
            }

            set
            {
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Size = value;
            }
        }

        [Browsable(false)]
        public Point MainFormDefaultWindowPosition
        {
            get
            {
                return m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormDefault].Position;
            }
            set
            {
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormDefault].Position = value;
            }
        }

        [Browsable(false)]
        public Size MainFormDefaultWindowSize
        {
            get
            {
                return m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormDefault].Size;
            }

            set
            {
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormDefault].Size = value;
            }
        }

        [Browsable(false)]
        public Point OptionsFormCurrentWindowPosition
        {
            get
            {
                return m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Position;
            }

            set
            {
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Position = value;
            }
        }

        [Browsable(false)]
        public Size OptionsFormCurrentWindowSize
        {
            get
            {
                return m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Size;
            }

            set
            {
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Size = value;
            }
        }

        [Browsable(false)]
        public Point OptionsFormDefaultWindowPosition
        {
            get
            {

                return m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormDefault].Position;
            }

            set
            {
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormDefault].Position = value;
            }
        }

        [Browsable(false)]
        public Size OptionsFormDefaultWindowSize
        {
            get
            {
                return m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormDefault].Size;
            }

            set
            {
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormDefault].Size = value;
            }
        }
        #endregion

        #region Save Options

        /// <summary>
        /// Persists window geometry and the visible options; recent documents and trendlines are
        /// not written here because their own methods save them as soon as they change.
        /// </summary>
        public void Save()
        {
            SaveFormsOptions();
            SaveVisibleOptions();
        }

        #region Forms Options
        /// <summary>
        /// Rebuilds the same Forms path that the Forms loader used.
        /// </summary>
        private void SaveFormsOptions()
        {
            string workspaceKeyPath = m_tfRootKeyPath + "\\Workspace";
            string formKeyPath = workspaceKeyPath + "\\Forms";
            FormsSave(formKeyPath);
        }
        #endregion

        #region Visible To User Options
        /// <summary>
        /// Writes data format, grid, config version, copy and log settings, each under the key its
        /// loader created; a missing key makes only that section skip.
        /// </summary>
        public void SaveVisibleOptions()
        {
            string workspaceKeyPath = m_tfRootKeyPath + "\\Workspace";

            // ---------------- Data Format ------------------ //
            string dataFormatKeyPath = workspaceKeyPath + "\\DataFormat";
            DataFormatSave(dataFormatKeyPath);

            // ---------------- Data Grid Settings ------------------ //
            string dataGridSettingsKeyPath = workspaceKeyPath + "\\DataGridSetting";
            DataGridSettingSave(dataGridSettingsKeyPath);

            // -------------- Config File ---------------- //
            string configFileKeyPath = workspaceKeyPath + "\\ConfigFile";
            ConfigFileSave(configFileKeyPath);

            // -------------- Copy Settings ---------------- //
            string copySettingKeyPath = workspaceKeyPath + "\\CopySetting";
            CopySettingSave(copySettingKeyPath);

            // -------------- Log Switch ---------------- //
            string logSwitchKeyPath = workspaceKeyPath + "\\LogSwitch";
            LogSwitchSave(logSwitchKeyPath);
        }
        #endregion

        #region Common Method For Option
        /// <summary>
        /// Maps the grid display text back to the enum; for example, "Copy Values and Headers"
        /// gives CopyWithHeader, and any other text gives Copy.
        /// </summary>
        private static GlobalDefinitions.CopyMode StringToCopyModeEnum(string copyModeString)
        {
            GlobalDefinitions.CopyMode copyMode = GlobalDefinitions.CopyMode.Copy;
            if (copyModeString == "Copy Values Only")
                copyMode = GlobalDefinitions.CopyMode.Copy;
            else if (copyModeString == "Copy Values and Headers")
                copyMode = GlobalDefinitions.CopyMode.CopyWithHeader;

            return copyMode;

        }

        /// <summary>
        /// Gives an empty string for any CopyMode other than the two mapped here.
        /// </summary>
        private static string CopyModeEnumToString(GlobalDefinitions.CopyMode copyMode)
        {
            string copyModeString = "";
            if (copyMode == GlobalDefinitions.CopyMode.Copy)
                copyModeString = "Copy Values Only";
            else if (copyMode == GlobalDefinitions.CopyMode.CopyWithHeader)
                copyModeString = "Copy Values and Headers";

            return copyModeString;
        }

        /// <summary>
        /// Turns a bool into the On/Off text used by OnOffConverter.
        /// </summary>
        private static string BoolToOnOffString(bool value)
        {
            return value ? "On" : "Off";
        }

        /// <summary>
        /// Only the exact text "On" gives true; everything else, including null, gives false.
        /// </summary>
        private static bool OnOffStringToBool(string onOffString)
        {
            return onOffString == "On" ? true : false;
        }
        #endregion

        #region Forms Save Options
        /// <summary>
        /// Saves only the current geometry of the two forms. Each step returns as soon as a key is
        /// missing, which also skips every later write, so a missing main form size key means
        /// nothing at all is saved.
        /// </summary>
        private void FormsSave(string keyPath)
        {
            // ---------- Main Form -------- //
            string mainFormKeyPath = keyPath + "\\MainForm";
            // ----- Current -------- //
            string currentMainWindowSizeKeyPath = mainFormKeyPath + "\\CurrentWindowSize";
            RegistryKey currentWindowSizeKey = Registry.CurrentUser.OpenSubKey(currentMainWindowSizeKeyPath, true);
            // The keys were created by Forms at load, so they are missing only if deleted while
            // the application runs.
            if (currentWindowSizeKey == null)
                return;
            currentWindowSizeKey.SetValue("Width", m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Size.Width);
            currentWindowSizeKey.SetValue("Height", m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Size.Height);

            string currentWindowPositionKeyPath = mainFormKeyPath + "\\CurrentWindowPosition";
            RegistryKey currentWindowPositionKey = Registry.CurrentUser.OpenSubKey(currentWindowPositionKeyPath, true);
            if (currentWindowPositionKey == null)
                return;

            currentWindowPositionKey.SetValue("X", m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Position.X);
            currentWindowPositionKey.SetValue("Y", m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Position.Y);

            // ----------- Options Form -------//
            string optionFormKeyPath = keyPath + "\\OptionsForm";
            // ----- Current -------- //
            string currentOptionsWindowSizeKeyPath = optionFormKeyPath + "\\CurrentWindowSize";
            currentWindowSizeKey = Registry.CurrentUser.OpenSubKey(currentOptionsWindowSizeKeyPath, true);
            if (currentWindowSizeKey == null)
                return;
            currentWindowSizeKey.SetValue("Width", m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Size.Width);
            currentWindowSizeKey.SetValue("Height", m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Size.Height);

            string currentOptionsWindowPositionKeyPath = optionFormKeyPath + "\\CurrentWindowPosition";
            currentWindowPositionKey = Registry.CurrentUser.OpenSubKey(currentOptionsWindowPositionKeyPath, true);
            if (currentWindowPositionKey == null)
                return;
            currentWindowPositionKey.SetValue("X", m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Position.X);
            currentWindowPositionKey.SetValue("Y", m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Position.Y);
        }
        #endregion

        #region Data Format Save Options
        /// <summary>
        /// Writes m_decimal as it is; DataFormat reads it back on the next load.
        /// </summary>
        private void DataFormatSave(string keyPath)
        {
            RegistryKey dataFormatKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (dataFormatKey == null)
                return;

            dataFormatKey.SetValue("Decimal", m_decimal);
        }
        #endregion

        #region Data Grid Settings
        /// <summary>
        /// Writes the flag, which is stored as True or False text.
        /// </summary>
        private void DataGridSettingSave(string keyPath)
        {
            RegistryKey dataGridSettingKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (dataGridSettingKey == null)
                return;
            dataGridSettingKey.SetValue("HideEmptyColumns", m_hideEmptyColumns);
        }
        #endregion

        #region Log Switch Save Options
        /// <summary>
        /// Persists the log switch; the level itself changes only through ApplyChanges.
        /// </summary>
        private void LogSwitchSave(string keyPath)
        {
            RegistryKey logSwitchKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (logSwitchKey == null)
                return;
            logSwitchKey.SetValue("TurnOnLog", m_turnOnLog);
        }
        #endregion

        #region Config File Save Options
        /// <summary>
        /// Writes the machine version, not the build's m_priceConfigFileVersion, so the stored
        /// value changes only after PRICEConfigFileVersionOnUserMachine is set.
        /// </summary>
        private void ConfigFileSave(string keyPath)
        {
            RegistryKey configFileKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (configFileKey == null)
                return;

            configFileKey.SetValue("PriceVersion", m_priceConfigFileVersionOnUserMachine);
        }
        #endregion

        #region Recent Document Save Options

        /// <summary>
        /// List.Remove drops only the first matching path and does nothing when the path is absent;
        /// the registry is rewritten either way.
        /// </summary>
        public void RemoveRecentDocument(string recentDocmentPath)
        {
            m_recentDocumentList.Remove(recentDocmentPath);
            UpdateRecentDocuments();
        }

        /// <summary>
        /// Inserts the path at the front as the newest entry, then drops the last item when the
        /// count exceeds RecentDocNum, so the list never grows beyond that limit.
        /// </summary>
        public void AddRecentDocument(string recentDocmentPath)
        {
            m_recentDocumentList.Insert(0, recentDocmentPath);


            if (m_recentDocumentList.Count > GlobalDefinitions.RecentDocNum)
            {
                m_recentDocumentList.RemoveAt(m_recentDocumentList.Count - 1);
            }

            UpdateRecentDocuments();

        }

        /// <summary>
        /// Writes the whole list to Workspace\RecentDocuments.
        /// </summary>
        private void UpdateRecentDocuments()
        {
            string workspaceKeyPath = m_tfRootKeyPath + "\\Workspace";
            string optionsFormKeyPath = workspaceKeyPath + "\\RecentDocuments";

            RecentDocumentSave(optionsFormKeyPath);
        }

        /// <summary>
        /// Returns without writing when the key is missing, and leaves the in-memory list as it is.
        /// </summary>
        private void RecentDocumentSave(string keyPath)
        {
            RegistryKey recentDocumentKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (recentDocumentKey == null)
                return;

            //delete all of the registry entries firstly
            string[] valueNames = recentDocumentKey.GetValueNames();
            // All old values are deleted first, so no stale ItemN value survives after the list
            // has shrunk.
            foreach (var value in valueNames)
            {
                recentDocumentKey.DeleteValue(value);
            }

            //write the values to regedit
            int num = 0;
            // Names run Item1, Item2 and so on in list order, so Item1 is the newest path.
            foreach (var item in m_recentDocumentList)
            {
                num++;
                string itemName = "Item" + num.ToString();
                recentDocumentKey.SetValue(itemName, item);
            }
        }
        #endregion

        /// <summary>
        /// Counts entries whose value is true; for example, three types with two set to true gives
        /// 2, and a null dictionary gives 0.
        /// </summary>
        public int NumerOfShownTrendlines()
        {
            int num = 0;
            if (m_trendlineShowDict == null)
                return num;

            foreach (var item in m_trendlineShowDict)
            {
                if (item.Value == true)
                    num++;
            }

            return num;
        }
        /// <summary>
        /// Clears and refills the dictionary with one entry for each valid trendline type.
        /// </summary>
        private void CreateTrendlineShowDict()
        {
            m_trendlineShowDict.Clear();

            List<TrendLineType> trendlines = Globals.GetValidTrendlineTypes();
            // Only TrendLineType.Unknown is hidden by default; every other valid type starts out
            // shown.
            foreach (var line in trendlines)
            {
                // TrendLineType.Average and TrendLineType.None is hideen by default
                // The rest of trendlines are shown by default
                if (line == TrendLineType.Unknown)
                    m_trendlineShowDict.Add(line, false);
                else
                    m_trendlineShowDict.Add(line, true);
            }
        }

        /// <summary>
        /// Persists the current trendline dictionary to Workspace\Trendlines right away.
        /// </summary>
        public void UpdateTrendlines()
        {
            string workspaceKeyPath = m_tfRootKeyPath + "\\Workspace";
            string trendlinesKeyPath = workspaceKeyPath + "\\Trendlines";

            TrendlinesSave(trendlinesKeyPath);
        }

        /// <summary>
        /// As with recent documents, old values are deleted before writing, so the stored names
        /// match the dictionary keys exactly and the count check in Trendlines passes on the next
        /// load.
        /// </summary>
        private void TrendlinesSave(string keyPath)
        {
            RegistryKey trendlinesKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (trendlinesKey == null)
                return;

            //delete all of the registry entries firstly
            string[] valueNames = trendlinesKey.GetValueNames();
            foreach (var value in valueNames)
            {
                trendlinesKey.DeleteValue(value);
            }

            //write the values to regedit
            foreach (var item in m_trendlineShowDict)
            {
                // The enum name is the value name, which is the form Enum.Parse in Trendlines
                // expects.
                string key = item.Key.ToString();
                trendlinesKey.SetValue(key, item.Value);
            }
        }

        /// <summary>
        /// Writes the enum and the bool as objects; CopySetting reads them back through ToString,
        /// so their text forms must parse as the enum name and as True or False.
        /// </summary>
        private void CopySettingSave(string keyPath)
        {
            RegistryKey copySettingKey = Registry.CurrentUser.OpenSubKey(keyPath, true);
            if (copySettingKey == null)
                return;
            copySettingKey.SetValue("CurrentCopyMode", m_copyMode);
            copySettingKey.SetValue("CopyActResMultipliers", m_copyActResMultipliers);
        }
        #endregion

        #region Load Position and Size
        /// <summary>
        /// Restores the stored current geometry, matching the form by its Name; forms with other
        /// names are left unchanged.
        /// </summary>
        public void LoadCurrentWindowPositionAndSize(Form form)
        {
            if (form == null)
                return;

            string name = form.Name;
            if (name == "MainForm")
            {
                form.Location = m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Position;
                form.Size = m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Size;
            }
            else if (name == "OptionsForm")
            {
                form.Location = m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Position;
                form.Size = m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Size;
            }
            
            else
                return;
        }
        /// <summary>
        /// Only updates the in-memory entry; the change reaches the registry when Save runs.
        /// </summary>
        public void SaveCurrentWindowPositionAndSize(Form form)
        {
            if (form == null)
                return;

            // RestoreBounds is used below whenever the form is not in the Normal state.
            bool isNormal = false;
            if (form.WindowState == FormWindowState.Normal)
                isNormal = true;

            string name = form.Name;
            if (name == "MainForm")
            {
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Position = isNormal ? form.Location : form.RestoreBounds.Location;
                // For a maximized or minimized form, RestoreBounds gives the normal-state size and
                // location, so reopening does not restore to the maximized size or an off-screen
                // minimized location.
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormCurrent].Size = isNormal ? form.Size : form.RestoreBounds.Size;
            }
            else if (name == "OptionsForm")
            {
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Position = form.Location;
                m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormCurrent].Size = isNormal ? form.Size : form.RestoreBounds.Size;
            }
            
            else
                return;
        }

        /// <summary>
        /// Applies the default geometry that Forms read or seeded, for example 1327 by 745 at (0,
        /// 0) for the main form on first run.
        /// </summary>
        public void LoadDefaultWindowPositionAndSize(Form form)
        {
            if (form == null)
                return;

            string name = form.Name;
            if (name == "MainForm")
            {
                form.Location = m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormDefault].Position;
                form.Size = m_formSizeAndPositionDict[FormSizeAndPositionEnum.MainFormDefault].Size;
            }
            else if (name == "OptionsForm")
            {
                form.Location = m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormDefault].Position;
                form.Size = m_formSizeAndPositionDict[FormSizeAndPositionEnum.OptionsFormDefault].Size;
            }
            else
                return;
        }
        #endregion

        /// <summary>
        /// Exposes the same connections object that Validate checks.
        /// </summary>
        [Browsable(false)]
        public TPDotNetDll.Database.Connections Connections { get { return m_connections; } }

        [Browsable(false)]
        public int CountryCode
        {
            get { return m_countryCode; }
        }

        /// <summary>
        /// IsValid depends only on the connection settings.
        /// </summary>
        public void Validate()
        {
            bool isValid = true;
            if (!m_connections.IsValid)
                isValid = false;

            IsValid = isValid;
        }

        #region Apply Changes
        public delegate void OptionPalletteChangedEventHandler(object sender, EventArgs e);
        public event OptionPalletteChangedEventHandler OnOptionPalletteChanged;

        public delegate void DataGridSettingChangedEventHandler(object sender, EventArgs e);
        public event DataGridSettingChangedEventHandler OnDataGridSettingChanged;

        public delegate void DataFormatChangedEventHandler(object sender, EventArgs e);
        public event DataFormatChangedEventHandler OnDataFormatChanged;


        /// <summary>
        /// Sets the logging level, then raises one event for each flagged category. A flag is
        /// cleared only when its event actually fires, so a change made while no handler is
        /// attached stays pending until a later call finds a subscriber.
        /// </summary>
        public void ApplyChanges()
        {
            // LogEventLevel.Fatal + 1 is above every defined level, so no log event passes the
            // switch when logging is off.
            if (m_turnOnLog == true)
                ApplicationSpace.LoggingLevelSwitch.MinimumLevel = LogEventLevel.Debug;
            else
                ApplicationSpace.LoggingLevelSwitch.MinimumLevel = LogEventLevel.Fatal + 1;

            // The flag is checked before the handler, and both must be set for the event to fire.
            if (m_brocastOptionChangedDict["PalletteSetting"] && OnOptionPalletteChanged != null)
            {
                OnOptionPalletteChanged(this, EventArgs.Empty);
                m_brocastOptionChangedDict["PalletteSetting"] = false;
            }

            if (m_brocastOptionChangedDict["DataGridSetting"] && OnDataGridSettingChanged != null)
            {
                OnDataGridSettingChanged(this, EventArgs.Empty);
                m_brocastOptionChangedDict["DataGridSetting"] = false;
            }

            if (m_brocastOptionChangedDict["DataFormat"] && OnDataFormatChanged != null)
            {
                OnDataFormatChanged(this, EventArgs.Empty);
                m_brocastOptionChangedDict["DataFormat"] = false;
            }
        }
        #endregion

        #region Data Grid Settings

        /// <summary>
        /// Maps the stored copy mode to a DataGridView clipboard mode; any CopyMode without a case
        /// here gives Disable, which turns copying off.
        /// </summary>
        public DataGridViewClipboardCopyMode GetCopyMode()
        {
            DataGridViewClipboardCopyMode cMode = DataGridViewClipboardCopyMode.Disable;
            switch (m_copyMode)
            {
                case GlobalDefinitions.CopyMode.Copy: cMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText; break;
                case GlobalDefinitions.CopyMode.CopyWithHeader: cMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText; break;
                default: break;
            }
            return cMode;
        }
        #endregion
    }

}
