/*
 * Holds the start screen's shared static state and the helpers its controls call. The state covers
 * template lists, project state, the cloud drive, cached version strings and registry key paths.
 * Initialize resets that state and builds the cloud drive, so it has to run before code reads the
 * template lists or CloudDrive. Registry helpers read values under the current user's key, which
 * is derived from the executing assembly's file version, and return empty strings, null or
 * defaults when a key is missing. Path helpers split drive, short UNC and long-prefixed paths by
 * hand so they can handle long paths.
 */
using Amazon.Runtime;

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;

using Microsoft.Win32;

using TPDotNetDll.Cloud;
using TPDotNetDll.Templates;

namespace GalvaNo
{
    /// <summary>
    /// Static holder, so every field and list here is one process-wide instance shared by all forms
    /// and controls.
    /// </summary>
    public static class Globals
    {
        // General
        public static bool PreviewOnly = false;

        public static string TPPRJExtension = ".tpprj";
        public static string EXCELExtension = ".xlsx";
        public static string OLDEXCELExtension = ".xls";
        public static Color TemplateSelectedColor = ColorTranslator.FromHtml("#C2D5F2");
        public static Color TemplateMouseEnterColor = ColorTranslator.FromHtml("#D5E1F2");

        public static Color ItemSelectedColor = ColorTranslator.FromHtml("#C2D5F2");
        public static Color ItemEnterColor = ColorTranslator.FromHtml("#D5E1F2");

        public static Color FileControlItemSelectedColor = ColorTranslator.FromHtml("#3E6DB5");
        public static Color FileControlItemEnterColor = ColorTranslator.FromHtml("#19478A");
        public static Color BlueBackgroudColor = ColorTranslator.FromHtml("#2B579A");
        public static Color SeparatorColor = ColorTranslator.FromHtml("#E1E1E1");
        public static Color ShadeBackgroudColor = ColorTranslator.FromHtml("#919191");

        /// <summary>
        /// Delimiter between the fields of a place string; ConstructComputerPlaceString joins four
        /// fields with it, so the parts themselves must not contain it.
        /// </summary>
        public static string PlaceSeparator = "@@2@@";

        public static int MaxSuggestedSeachesNum = 7;
        public static int CHECKFORUPDATE_TOKENSIZE = 6;

        [DllImport("user32.dll")]
        public static extern int SendMessage(IntPtr hWnd, int wMsg, bool wParam, int lParam);
        private const int WM_SETREDRAW = 11;
        /// <summary>
        /// Sends WM_SETREDRAW with 0 so the control stops repainting while many child changes are
        /// made; each call must be paired with ResumeDrawing, or the control stays unpainted.
        /// </summary>
        public static void SuspendDrawing(Control parent)
        {
            if (parent == null || parent.IsDisposed)
                return;

            NativeMethods.SendMessage(parent.Handle.ToInt32(), WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero);
        }
        /// <summary>
        /// Turns redrawing back on, then calls Refresh because changes made while drawing was off
        /// were never painted.
        /// </summary>
        public static void ResumeDrawing(Control parent)
        {
            if (parent == null || parent.IsDisposed)
                return;

            NativeMethods.SendMessage(parent.Handle.ToInt32(), WM_SETREDRAW, (IntPtr)1, IntPtr.Zero);
            parent.Refresh();
        }

        /// <summary>
        /// Event argument that carries one Template to event handlers; the template is fixed at
        /// construction and exposed read-only.
        /// </summary>
        public class TemplateEventArgs : EventArgs
        {
            private readonly Template _template;

            public Template Template
            {
                get { return _template; }
            }

            public TemplateEventArgs(Template template)
            {
                _template = template;
            }
        }
        // end of General

        // User controls

        public class TransparentCtrl : Control
        {
            /// <summary>
            /// SupportsTransparentBackColor has to be on before BackColor can be set to
            /// Transparent; Opaque stops the control from painting its own background.
            /// </summary>
            public TransparentCtrl()
            {
                SetStyle(ControlStyles.SupportsTransparentBackColor, true);
                SetStyle(ControlStyles.Opaque, true);
                BackColor = Color.Transparent;
            }

            // we need to ask the style to make us transparent
            protected override CreateParams CreateParams
            {
                get
                {
                    var cp = base.CreateParams;
                    // 0x20 is the Win32 WS_EX_TRANSPARENT extended style, OR-ed onto the base
                    // style so that windows beneath paint first.
                    cp.ExStyle |= 0x20;
                    return cp;
                }
            }
        }

        // end of user controls

        // template
        public enum PLACESWITCH
        {
            /// <summary>
            /// UNKNOWN is pinned to 0, so default(PLACESWITCH) and an uninitialized field read as
            /// UNKNOWN.
            /// </summary>
            UNKNOWN = 0,
            RECENTPROJECTS,
            COMPUTER,
            DATABASE,
            ADDAPLACE,
            OTHER,
        }

        /// <summary>
        /// Unlike PLACESWITCH, UNKNOWN is last here, so default(PLACE_TYPE) is COMPUTER.
        /// </summary>
        public enum PLACE_TYPE
        {
            COMPUTER,
            DATABASE,
            OTHER,
            UNKNOWN,
        }

        // end of template

        // File control 
        public enum FILECONTROL_TYPE
        {
            /// <summary>
            /// NEW is the first member, so default(FILECONTROL_TYPE) is NEW, not UNKNOWN.
            /// </summary>
            NEW,
            OPEN,
            SAVE,
            SAVEAS,
            IMPORT,
            EXPORT,
            PRINT,
            SHARING,
            CLOSE,
            ACCOUNT,
            OPTIONS,
            EXIT,
            UNKNOWN,
        }
        //end of file control

        private static bool _searchOnlineTemplates = false;
        /// <summary>
        /// Seeded by Initialize from CanSearchInternetTemplates; it can be overwritten afterwards
        /// without touching the registry.
        /// </summary>
        public static bool SearchOnlineTemplates
        {
            get { return _searchOnlineTemplates; }
            set { _searchOnlineTemplates = value; }
        }

        /// <summary>
        /// Has no storage of its own: reads and writes go to TemplateGlobals.CloudDrive, so
        /// template code and this class share one drive instance.
        /// </summary>
        public static BaseCloudDrive CloudDrive
        {
            get { return TemplateGlobals.CloudDrive; }
            set { TemplateGlobals.CloudDrive = value; }
        }

        /// <summary>
        /// The list instance can be replaced through the setter; Initialize clears whichever
        /// instance is current at that point.
        /// </summary>
        private static List<Template> _featuredTemplates = new List<Template>();
        public static List<Template> FeaturedTemplates
        {
            get { return _featuredTemplates; }
            set { _featuredTemplates = value; }
        }

        private static List<Template> _personalTemplates = new List<Template>();
        public static List<Template> PersonalTemplates
        {
            get { return _personalTemplates; }
            set { _personalTemplates = value; }
        }

        private static TemplatesLocation _templatesLocation = new TemplatesLocation();
        public static TemplatesLocation TemplatesLocation
        {
            get { return _templatesLocation; }
            set { _templatesLocation = value; }
        }

        /// <summary>
        /// Module handle that GetDisplayName passes to LoadString; it stays IntPtr.Zero until a
        /// caller assigns it.
        /// </summary>
        private static IntPtr _resourceDllPtr = IntPtr.Zero;
        public static IntPtr ResourceDllPtr
        {
            get { return _resourceDllPtr; }
            set { _resourceDllPtr = value; }
        }

        /// <summary>
        /// Compared against each TemplateSummaryControl's Template.Name to decide which one is
        /// painted as selected.
        /// </summary>
        public static string CurrentlySelectedTemplateTitle { get; set; }

        private static string _majorVersion;
        /// <summary>
        /// Reads the executing assembly file's major version once and caches it as a string; the
        /// empty-string check means a cached empty value would be read again.
        /// </summary>
        public static string MajorVersion
        {
            get
            {
                if (string.IsNullOrEmpty(_majorVersion))
                    _majorVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileMajorPart.ToString();
                return _majorVersion;
            }
        }

        private static string _minorVersion;
        public static string MinorVersion
        {
            get
            {
                if (string.IsNullOrEmpty(_minorVersion))
                    _minorVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileMinorPart.ToString();
                return _minorVersion;
            }
        }

        private static string _appVersion;
        public static string AppVersion
        {
            get
            {
                if (string.IsNullOrEmpty(_appVersion))
                    _appVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;
                return _appVersion;
            }
        }

        /// <summary>
        /// Built from the cached major and minor versions; for file version 16.4 the key name ends
        /// in "_16_4". Every other registry path below is derived from this one.
        /// </summary>
        private static string _truePlanningRegistryPath;
        public static string TruePlanningRegistryPath
        {
            get
            {
                if (string.IsNullOrEmpty(_truePlanningRegistryPath))
                    _truePlanningRegistryPath = string.Format(@"Software\PRICE Systems\TruePlanning_{0}_{1}", MajorVersion, MinorVersion);
                return _truePlanningRegistryPath;
            }
        }

        /// <summary>
        /// Path.Combine is used on registry key names because both use a backslash as the
        /// separator, giving "&lt;base&gt;\Client\TruePlanner".
        /// </summary>
        private static string _truePlannerRegistryPath;
        public static string TruePlannerRegistryPath
        {
            get
            {
                if (string.IsNullOrEmpty(_truePlannerRegistryPath))
                    _truePlannerRegistryPath = Path.Combine(TruePlanningRegistryPath, "Client", "TruePlanner");
                return _truePlannerRegistryPath;
            }
        }

        /// <summary>
        /// Under TruePlannerRegistryPath; GetRecentProjects reads every value in this key.
        /// </summary>
        private static string _recentProjectsRegistryPath;
        public static string RecentProjectsRegistryPath
        {
            get
            {
                if (string.IsNullOrEmpty(_recentProjectsRegistryPath))
                    _recentProjectsRegistryPath = Path.Combine(TruePlannerRegistryPath, "Workspace", "MRU_List", "Recent_Projects");
                return _recentProjectsRegistryPath;
            }
        }

        /// <summary>
        /// Under the base key, not the TruePlanner key; each subkey here is one saved connection.
        /// </summary>
        private static string _connectionRegistryPath;
        public static string ConnectionRegistryPath
        {
            get
            {
                if (string.IsNullOrEmpty(_connectionRegistryPath))
                    _connectionRegistryPath = Path.Combine(TruePlanningRegistryPath, "Connections");
                return _connectionRegistryPath;
            }
        }

        public static bool AllowDBConnections = false;

        /// <summary>
        /// Sits inside GetTempPath's folder, so its first read hits the registry; the result is
        /// then cached for the life of the process.
        /// </summary>
        private static string _pricePinnedTemplatePath;
        public static string PricePinnedTemplatePath
        {
            get
            {
                if (string.IsNullOrEmpty(_pricePinnedTemplatePath))
                    _pricePinnedTemplatePath = Path.Combine(GetTempPath(), "PRICEPinnedTemplates");
                return _pricePinnedTemplatePath;
            }
        }

        /// <summary>
        /// Returns false when the TruePlanner key is missing, but true when the key exists without
        /// the value, because true is the GetValue default.
        /// </summary>
        public static bool GetShowStartScreenFlag()
        {
            var key = Registry.CurrentUser.OpenSubKey(TruePlannerRegistryPath, false);
            if (key == null)
                return false;

            return Convert.ToBoolean(key.GetValue("ShowStartScreenFlag", true));
        }

        /// <summary>
        /// Initialize calls SetDefaultValues on the current instance, and SetProjectState parses
        /// into it in place.
        /// </summary>
        private static ProjectState _projectState = new ProjectState();
        public static ProjectState ProjectState
        {
            get { return _projectState; }
            set { _projectState = value; }
        }

        private static string _productName;
        public static string ProductName
        {
            get { return _productName; }
            set { _productName = value; }
        }

        private static string _productVersion;
        public static string ProductVersion
        {
            get { return _productVersion; }
            set { _productVersion = value; }
        }

        /// <summary>
        /// Shared message object, replaceable through the setter; nothing in this class reads it.
        /// </summary>
        private static MasterControlMessage _masterControlMessage = new MasterControlMessage();
        public static MasterControlMessage MasterControlMessage
        {
            get { return _masterControlMessage; }
            set { _masterControlMessage = value; }
        }

        /// <summary>
        /// Configured in Initialize for 32-bit colour and 19x16 images, so images should be added
        /// after Initialize runs.
        /// </summary>
        public static ImageList coTreeImageList = new ImageList();
        #region Image List Wrappers
        /// <summary>
        /// Yields "&lt;pinned folder&gt;\&lt;templateName&gt;" plus the image extension; an empty
        /// or null name gives "" instead of a path.
        /// </summary>
        public static string GetPinnedImageFilePath(string templateName)
        {
            if (string.IsNullOrEmpty(templateName))
                return "";

            return Path.Combine(PricePinnedTemplatePath, templateName) + TemplateGlobals.ImageExtension;
        }

        #endregion

        #region StringUtilities

        public static string ConstructComputerPlaceString(string path)
        {
            if (string.IsNullOrEmpty(path))
                return "";

            return path + PlaceSeparator + "Computer" + PlaceSeparator + GetDirectoryNameLongPath(path) + PlaceSeparator + Path.GetFileName(path);
        }

        /// <summary>
        /// Resets the shared state and builds the cloud drive. Lists are cleared in place, so
        /// anyone holding a reference to them sees them empty.
        /// </summary>
        public static void Initialize()
        {
            // Initialize User Variables
            CurrentlySelectedTemplateTitle = "";
            _featuredTemplates.Clear();
            _personalTemplates.Clear();
            _projectState.SetDefaultValues();
            _productName = "";
            _productVersion = "";
            // Reads the registry flag once here; later changes to the registry value are not seen
            // until Initialize runs again.
            _searchOnlineTemplates = CanSearchInternetTemplates();

            // Set up image list
            coTreeImageList.ColorDepth = ColorDepth.Depth32Bit;
            coTreeImageList.TransparentColor = Color.Transparent;
            coTreeImageList.ImageSize = new Size(19, 16);

            var accessKeyId = "YOUR_AWS_ACCESS_KEY_ID";

            var secretKey = "YOUR_AWS_SECRET_ACCESS_KEY";

            var amazonRegion = "us-east-1";

            var bucket = "ustemplates";

            // The session token is empty; only the key pair is carried over into the
            // BasicAWSCredentials passed to the drive.
            var credentials = new ImmutableCredentials(accessKeyId, secretKey, "");

            // Assigning goes through the CloudDrive property, so the new drive also replaces
            // TemplateGlobals.CloudDrive, built from fixed key, region and bucket values.
            CloudDrive = new AmazonCloudDrive(
                new BasicAWSCredentials(credentials.AccessKey, credentials.SecretKey),
                amazonRegion,
                bucket);
        }

        /// <summary>
        /// Parses the string into the existing ProjectState object rather than creating a new one,
        /// so references to Globals.ProjectState stay valid.
        /// </summary>
        public static void SetProjectState(string projectStateString)
        {
            _projectState.ParseStateString(projectStateString);
        }

        /// <summary>
        /// Looks up a string resource by id in the module behind ResourceDllPtr, falling back to
        /// defaultString.
        /// </summary>
        public static string GetDisplayName(uint resourceId, string defaultString)
        {
            // Buffer of 8192 chars; LoadString truncates longer resources to fit and returns the
            // number of characters copied.
            var buffer = new StringBuilder(8192);
            var length = NativeMethods.LoadString(_resourceDllPtr, resourceId, buffer, buffer.Capacity);
            var result = defaultString;

            // A length of 0 means the resource was not found or is empty, so defaultString is
            // returned unchanged.
            if (length > 0)
                result = buffer.ToString(0, length);

            return result;
        }

        /// <summary>
        /// Counts how many templates list each category; a template whose Category holds several
        /// names joined by SPLIT_SEPARATOR counts once per name. Null or empty input gives null,
        /// not an empty sequence.
        /// </summary>
        public static IOrderedEnumerable<KeyValuePair<string, long>> GetOrderedCategories(List<Template> templates)
        {
            if (templates == null || templates.Count == 0)
                return null;

            var categories = new Dictionary<string, long>();
            foreach (var template in templates)
            {
                // For categories "A<sep>B" and "A", the counts become A=2 and B=1, and the result
                // orders A before B.
                var cates = template.Category.Split(TemplateGlobals.SPLIT_SEPARATOR);
                foreach (var c in cates)
                {
                    if (categories.ContainsKey(c))
                        categories[c] = categories[c] + 1;
                    else
                        categories.Add(c, 1);
                }
            }

            // Deferred LINQ query over the dictionary built above, sorted by count with the
            // highest first.
            return categories.OrderByDescending(key => key.Value);
        }

        /// <summary>
        /// A missing TruePlanner key means false; a missing value defaults to 1 and so means true;
        /// any stored value other than 1 means false.
        /// </summary>
        public static bool CanSearchInternetTemplates()
        {
            var key = Registry.CurrentUser.OpenSubKey(TruePlannerRegistryPath, false);
            if (key == null)
                return false;

            if (Convert.ToInt32(key.GetValue("SearchOnlineTemplatesFlag", 1)) == 1)
                return true;

            return false;
        }

        /// <summary>
        /// Reports whether a request to the check URL gets any response within the timeout.
        /// </summary>
        public static bool DetectInternetConnection()
        {
            // InternetCheckUrl in the TruePlanner key points the check at another host.
            var key = Registry.CurrentUser.OpenSubKey(TruePlannerRegistryPath, false);
            var url = key == null ? "http://www.google.com" : key.GetValue("InternetCheckUrl", "http://www.google.com").ToString();

            WebResponse response = null;
            try
            {
                var request = WebRequest.Create(url);
                // 10,000 ms timeout for the request.
                request.Timeout = 10000;
                response = request.GetResponse();
            }
            catch (WebException ex)
            {
                // Only a WebException (no network, timeout, HTTP error) maps to false; other
                // exception types propagate to the caller.
                return false;
            }
            finally
            {
                // The response is closed in finally so the connection is released on both the
                // success path and the failure path.
                if (response != null)
                    response.Close();
            }
            return true;
        }

        /// <summary>
        /// False when source or toCheck is null; otherwise true if any element equals toCheck under
        /// comp, e.g. "A.tpprj" matches "a.TPPRJ" with OrdinalIgnoreCase.
        /// </summary>
        public static bool ListContains(List<string> source, string toCheck, StringComparison comp)
        {
            return source != null
                && toCheck != null
                && source.Any(s => s.Equals(toCheck, comp));
        }

        /// <summary>
        /// Converts bytes to kilobytes, rounded with Math.Round's default to-even rule: 1536 bytes
        /// gives 2, and 2560 bytes (2.5 KB) also gives 2.
        /// </summary>
        public static long GetFileSize(double sizeInByte)
        {
            return (long)Math.Round(sizeInByte / 1024, 0);
        }
        #endregion
        #region RegistryUtilities

        /// <summary>
        /// Reads AppDataPath from the base key; a missing value also yields "".
        /// </summary>
        public static string GetAppDataPath()
        {
            var key = Registry.CurrentUser.OpenSubKey(TruePlanningRegistryPath, false);
            var defaultValue = "";
            // A missing TruePlanning key returns the empty default, like the TruePlanner lookups.
            return key == null ? defaultValue : key.GetValue("AppDataPath", defaultValue).ToString();
        }

        /// <summary>
        /// Either the registry TempPath or the system temp folder, with a fixed product subfolder
        /// appended in both cases.
        /// </summary>
        public static string GetTempPath()
        {
            var key = Registry.CurrentUser.OpenSubKey(TruePlanningRegistryPath, false);
            // If there is no TempPath key in the registry, use the current temp environment path.
            string defaultValue = Path.GetTempPath();

            // Path.Combine adds the subfolder name; the folder is not created here.
            return Path.Combine(key == null ? defaultValue : key.GetValue("TempPath", defaultValue).ToString(), "TruePlanning_16_4");
        }

        /// <summary>
        /// InstallDir from the base key, or "" when the key or the value is missing.
        /// </summary>
        public static string GetInstallDir()
        {
            var key = Registry.CurrentUser.OpenSubKey(TruePlanningRegistryPath, false);
            var defaultValue = "";
            return key == null ? defaultValue : key.GetValue("InstallDir", defaultValue).ToString();
        }

        /// <summary>
        /// Reads UserTemplatesPath from the TruePlanner key; a missing key or value gives "".
        /// </summary>
        public static string GetPersonalTemplatePath()
        {
            var key = Registry.CurrentUser.OpenSubKey(TruePlannerRegistryPath, false);
            if (key == null)
                return "";

            var defaultValue = "";
            return key.GetValue("UserTemplatesPath", defaultValue).ToString();
        }

        /// <summary>
        /// Reads WebTemplatesPath from the TruePlanner key; a missing key or value gives "".
        /// </summary>
        public static string GetDownloadTemplatePath()
        {
            var key = Registry.CurrentUser.OpenSubKey(TruePlannerRegistryPath, false);
            if (key == null)
                return "";

            var defaultValue = "";
            return key.GetValue("WebTemplatesPath", defaultValue).ToString();
        }

        /// <summary>
        /// Resolves the installed templates folder. An explicit InstalledTemplatesPath wins;
        /// otherwise it builds installDir\countryCode\Templates. Everything depends on the
        /// TruePlanner key existing, and without it the result is "".
        /// </summary>
        public static string GetInstalledTemplatePath()
        {
            var key = Registry.CurrentUser.OpenSubKey(TruePlannerRegistryPath, false);
            if (key != null)
            {
                var defaultValue = "";
                var installedTemplatesPath = key.GetValue("InstalledTemplatesPath", defaultValue).ToString();

                // Any non-empty registry value is returned as is, without checking that the folder
                // exists.
                if (installedTemplatesPath != "")
                    return installedTemplatesPath;

                // Switches to the base key to read InstallDir and CountryCode.
                key = Registry.CurrentUser.OpenSubKey(TruePlanningRegistryPath, false);

                var installDir = "";
                var countryCode = "";

                if (key != null)
                {
                    installDir = key.GetValue("InstallDir", defaultValue).ToString();
                    // CountryCode defaults to "1033"; with InstallDir "C:\App" and no CountryCode
                    // the result is "C:\App\1033\Templates". If the base key is missing,
                    // countryCode stays "", and Path.Combine then gives "C:\App\Templates".
                    countryCode = key.GetValue("CountryCode", "1033").ToString();
                }

                // An empty InstallDir falls back to the folder holding the executing assembly,
                // taken from its CodeBase URI as a local path.
                if (installDir == "")
                {
                    // Use the file location as the install location.
                    installDir = Globals.GetDirectoryNameLongPath(new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath);
                }

                if (installDir != "")
                {
                    // Nested Path.Combine keeps the segment order installDir, countryCode,
                    // "Templates".
                    return Path.Combine(Path.Combine(installDir, countryCode), "Templates");
                }
            }

            return "";
        }

        /// <summary>
        /// Reads WorkgroupTemplatesPath from the TruePlanner key; a missing key or value gives "".
        /// </summary>
        public static string GetWorkgroupTemplatePath()
        {
            var key = Registry.CurrentUser.OpenSubKey(TruePlannerRegistryPath, false);
            if (key == null)
                return "";

            var defaultValue = "";
            return key.GetValue("WorkgroupTemplatesPath", defaultValue).ToString();
        }

        /// Gets the recent projects from the registry.
        public static List<string> GetRecentProjects()
        {
            var recentProjects = new List<string>();

            var key = Registry.CurrentUser.OpenSubKey(RecentProjectsRegistryPath, false);
            if (key == null)
                return recentProjects;

            // Order follows GetValueNames, not any recency order, and every value is turned into a
            // string with ToString.
            var valueNames = key.GetValueNames();
            foreach (var valueName in valueNames)
                recentProjects.Add(key.GetValue(valueName).ToString());

            return recentProjects;
        }

        /// <summary>
        /// Collects the ConnectionName value of each subkey under ConnectionRegistryPath; a missing
        /// key gives an empty list.
        /// </summary>
        public static List<string> GetConnectionNameList()
        {
            var key = Registry.CurrentUser.OpenSubKey(ConnectionRegistryPath, false);
            var connectionNames = new List<string>();

            if (key != null)
            {
                var subkeys = key.GetSubKeyNames();

                foreach (var subkey in subkeys)
                {
                    // Each subkey is opened read-only and disposed after its name is read.
                    using (var subkeyRegistryKey = key.OpenSubKey(subkey, false))
                    {
                        var name = subkeyRegistryKey.GetValue("ConnectionName").ToString();

                        // Empty names are skipped, so the list can be shorter than the number of
                        // subkeys.
                        if (!string.IsNullOrEmpty(name))
                            connectionNames.Add(name);
                    }
                }
            }

            return connectionNames;
        }
        #endregion

        #region PathUtilities

        /// <summary>
        /// Makes a path shorter for display, and only for COMPUTER places; other types return the
        /// path unchanged.
        /// </summary>
        public static string GenerateDisplayPath(string path, PLACE_TYPE type)
        {
            if (string.IsNullOrEmpty(path))
                return "";

            var displayPath = path;
            if (type == PLACE_TYPE.COMPUTER)
            {
                // Checks run in order: long prefix, short UNC, drive root, then folders under
                // Documents or Desktop. "\\?\" has to be tested before "\\" because it also starts
                // with two backslashes.
                if (displayPath.StartsWith("\\\\?\\"))
                {
                    // If path is long and UNC, display like "\\server\path" (not "\\?\share\path").
                    displayPath = displayPath.Remove(0, 4);
                }
                else if (displayPath.StartsWith("\\\\"))
                {
                    // If path is short and UNC, remove one '\\' (won't work with Path class).
                    displayPath = displayPath.Remove(0, 2);
                }
                else if (GetPathRootLongPath(path) == path)
                {
                    // The path equals its own root here, e.g. "C:\", which is shown as "C:".
                    displayPath = path.TrimEnd(Path.DirectorySeparatorChar);
                }
                else
                {
                    // From here the display text is the parent folder, not the full path, and it
                    // keeps the full parent when it is under neither special folder.
                    var parentPath = GetDirectoryNameLongPath(path);
                    // Null means the path has no parent (e.g. a bare "D:"), so the original path
                    // is shown.
                    if (parentPath == null)
                        return displayPath;
                    // If path is under MyDocuments, convert the path to start with "My Documents".
                    if (parentPath.StartsWith(
                        Environment.GetFolderPath(Environment.SpecialFolder.Personal)))
                    {
                        displayPath = "My Documents" + parentPath.Replace(
                            Environment.GetFolderPath(Environment.SpecialFolder.Personal), "");
                    }
                    // If path is under Desktop, convert the path to start with "Desktop".
                    else if (parentPath.StartsWith(
                        Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))
                    {
                        displayPath = "Desktop" + parentPath.Replace(
                            Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "");
                    }
                }
            }
            return displayPath;
        }

        /// <summary>
        /// True for a root such as "C:\" and for exact, case-sensitive matches with the Documents
        /// or Desktop folder; subfolders of them give false.
        /// </summary>
        public static bool IsSpecialFolder(string path)
        {
            if (GetPathRootLongPath(path) == path
                || string.Equals(path, Environment.GetFolderPath(Environment.SpecialFolder.Personal))
                || string.Equals(path, Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))
            {
                return true;
            }
            return false;
        }
        #endregion

        #region TextBoxUtilities

        /// <summary>
        /// Only acts on borderless textboxes.
        /// </summary>
        public static void FixTextboxBorderStyleIssue(TextBox textBox)
        {
            // Fix the minimum height of textbox issue
            if (textBox.BorderStyle == BorderStyle.None)
            {
                // A single-line TextBox sizes its height from its font, so Multiline is turned on
                // while the 30-pixel minimum and height are set, then turned back off.
                textBox.Multiline = true;
                textBox.MinimumSize = new Size(0, 30);
                textBox.Size = new Size(textBox.Size.Width, 30);
                textBox.Multiline = false;
            }
        }
        #endregion
        #region TemplateSummaryControl Layout Utilities
        /// <summary>
        /// Repaints the summary controls so only the one whose template name equals
        /// CurrentlySelectedTemplateTitle has the selected colour.
        /// </summary>
        public static void UpdateTemplateSummaryControlsBackgroundColor(FlowLayoutPanel flowLayoutPanel)
        {
            if (flowLayoutPanel == null || flowLayoutPanel.Controls.Count == 0)
                return;

            foreach (var control in flowLayoutPanel.Controls)
            {
                // Exact type comparison, so subclasses of TemplateSummaryControl are skipped as
                // well as other controls.
                if (control.GetType() != typeof(TemplateSummaryControl))
                    continue;

                var ctrl = (TemplateSummaryControl)control;
                // Every non-matching control is reset to Transparent, so any earlier highlight is
                // cleared.
                if (CurrentlySelectedTemplateTitle == ctrl.Template.Name)
                    ctrl.BackColor = Globals.ItemSelectedColor;
                else
                    ctrl.BackColor = Color.Transparent;
            }
        }

        /// <summary>
        /// Replaces the panel's contents with the given controls stacked in one full-width column;
        /// null or empty input leaves the panel untouched.
        /// </summary>
        public static void AddControlsToTableLayoutPanel(TableLayoutPanel tlp, List<UserControl> controlList)
        {
            if (tlp == null || controlList == null || controlList.Count == 0)
                return;

            tlp.ColumnStyles.Clear();
            tlp.RowStyles.Clear();
            // Existing controls are disposed, not just removed. The ToList copy is needed because
            // disposing a control takes it out of the live collection being iterated.
            foreach (var control in tlp.Controls.Cast<Control>().ToList())
                control.Dispose();

            tlp.Controls.Clear();

            tlp.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            tlp.ColumnCount = 1;

            // One extra row; for 3 controls, rows 0 to 2 are AutoSize and row 3 takes the leftover
            // height, so the controls stay packed at the top.
            tlp.RowCount = controlList.Count + 1;

            for (var i = 0; i < controlList.Count; i++)
            {
                var control = controlList[i];
                control.Dock = DockStyle.Fill;

                // RowStyles are added in the same order as the rows, so style i applies to control
                // i.
                tlp.RowStyles.Add(new RowStyle(SizeType.AutoSize));
                tlp.Controls.Add(control, 0, i);
            }

            // The trailing percent row soaks up spare space instead of stretching the last
            // control.
            tlp.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
        }

        /// <summary>
        /// Orders templates as: the blank template, then pinned templates by Title, then the rest
        /// by LastUsedTime with the newest first and ties broken by Title.
        /// </summary>
        public static List<Template> GetOrderedTemplateList(List<Template> templateList)
        {
            if (templateList == null)
                return null;

            // An empty list is returned as the same instance; non-empty input gets a new list, and
            // null gives null.
            if (templateList.Count == 0)
                return templateList;

            var pinnedTemplateList = new List<Template>();
            var personalTemplateList = new List<Template>();

            Template blankTemplate = null;

            foreach (var template in templateList)
            {
                // BLANK is checked before IsPinned, so a pinned blank template still goes first.
                // With several BLANK templates, only the last one seen is kept.
                if (template.Type == TemplateGlobals.TEMPLATE_TYPE.BLANK)
                    blankTemplate = template;
                else if (template.IsPinned)
                    pinnedTemplateList.Add(template);
                else
                    personalTemplateList.Add(template);
            }

            pinnedTemplateList = pinnedTemplateList.OrderBy(x => x.Title).ToList();
            // ThenBy(Title) gives a fixed order when LastUsedTime values are equal.
            personalTemplateList = personalTemplateList.OrderByDescending(x => x.LastUsedTime).ThenBy(x => x.Title).ToList();

            var orderedTemplateList = new List<Template>();
            // With no BLANK template, the list starts directly with the pinned ones.
            if (blankTemplate != null)
                orderedTemplateList.Add(blankTemplate);
            orderedTemplateList.AddRange(pinnedTemplateList);
            orderedTemplateList.AddRange(personalTemplateList);
            return orderedTemplateList;
        }
        #endregion
        #region RegistryUtilities_PRICETemplates

        /// the pin button was clicked. Update registry keeping track of template pinned status.
        public static void UpdatePinnedTemplateInRegistry(Template template)
        {
            // Opens the TruePlanner key for writing; without that key nothing is recorded.
            var key = Registry.CurrentUser.OpenSubKey(TruePlannerRegistryPath, true);
            if (key == null)
                return;

            string defaultValue = "";
            var pinnedTemplateString = key.GetValue("PinnedTemplates", defaultValue).ToString();
            // Pinning appends the name followed by SPLIT_SEPARATOR, so a stored string always ends
            // with the separator after a pin.
            if (template.IsPinned)
            {
                pinnedTemplateString += template.Name + TemplateGlobals.SPLIT_SEPARATOR;
            }
            else
            {
                // Unpinning splits, removes the first entry equal to the name and rejoins;
                // "A<sep>B<sep>" split gives ["A","B",""], and removing A writes back "B<sep>".
                var pinnedTemplates = pinnedTemplateString.Split(TemplateGlobals.SPLIT_SEPARATOR).ToList();
                if (pinnedTemplates.Contains(template.Name))
                {
                    pinnedTemplates.Remove(template.Name);
                }

                // Joining keeps the empty trailing entry, so the trailing separator survives the
                // rewrite.
                pinnedTemplateString = string.Join(TemplateGlobals.SPLIT_SEPARATOR.ToString(), pinnedTemplates.ToArray());
            }

            key.SetValue("PinnedTemplates", pinnedTemplateString);
        }


        /// <summary>
        /// Null when the TruePlanner key is missing; otherwise the stored string split on
        /// SPLIT_SEPARATOR, including any empty pieces.
        /// </summary>
        private static List<string> GetPinnedTemplateNamesFromRegistry()
        {
            var key = Registry.CurrentUser.OpenSubKey(TruePlannerRegistryPath, false);
            if (key == null)
                return null;

            var defaultValue = "";
            return key.GetValue("PinnedTemplates", defaultValue).ToString().Split(TemplateGlobals.SPLIT_SEPARATOR).ToList();
        }

        /// <summary>
        /// Marks templates whose Name appears in the registry pin list. It only ever sets IsPinned
        /// to true, never clears it.
        /// </summary>
        public static void UpdateTemplatesPinnedInformation(List<Template> templateList)
        {
            if (templateList == null || templateList.Count == 0)
                return;

            var pinnedTemplateNames = GetPinnedTemplateNamesFromRegistry();
            if (pinnedTemplateNames == null || pinnedTemplateNames.Count == 0)
                return;

            foreach (var pinnedTemplateName in pinnedTemplateNames)
            {
                // Find returns the first template with that name, so only one template per stored
                // name is marked.
                var pinnedTemplate = templateList.Find(item => item.Name == pinnedTemplateName);
                if (pinnedTemplate != null)
                    pinnedTemplate.IsPinned = true;
            }
        }
        #endregion
        #region Template Preparation and Download
        /// <summary>
        /// Briefly cycles the matching template control's colour as a visual cue and leaves it in
        /// TemplateSelectedColor.
        /// </summary>
        public static void FlashTemplateBackGround(FlowLayoutPanel flp, string templateName)
        {
            if (flp == null)
                return;

            foreach (var control in flp.Controls)
            {
                if (control.GetType() != typeof(TemplateSummaryControl))
                    continue;

                var ctrl = (TemplateSummaryControl)control;
                if (ctrl.Template.Name != templateName)
                    continue;

                // Runs on the calling thread: each Update forces an immediate repaint because
                // Thread.Sleep blocks the message loop, and the four 200 ms waits freeze the UI
                // for about 800 ms.
                ctrl.BackColor = Color.Transparent;
                ctrl.Update();
                Thread.Sleep(200);
                ctrl.BackColor = Color.LightSkyBlue;
                ctrl.Update();
                Thread.Sleep(200);
                ctrl.BackColor = Color.LightSteelBlue;
                ctrl.Update();
                Thread.Sleep(200);
                ctrl.BackColor = Color.Transparent;
                ctrl.Update();

                Thread.Sleep(200);
                ctrl.BackColor = TemplateSelectedColor;
                ctrl.Update();
                // Stops after the first control whose template name matches.
                break;
            }
        }

        //Downloads the template locally
        public static void DownloadTemplates(Template template)
        {
            if (template == null)
                return;

            // Looks for an existing featured template with the same Title; if found, its local
            // file is deleted and the list entry is swapped for the new template.
            var existedTemplate = FeaturedTemplates.Find(item =>
                item.Type == TemplateGlobals.TEMPLATE_TYPE.FEATURED && item.Title == template.Title);
            if (existedTemplate != null)
            {
                File.Delete(existedTemplate.LocalPath);
                FeaturedTemplates.Remove(existedTemplate);

                FeaturedTemplates.Add(template);
            }

            // The file is saved as TemplateDownloadLocation\template.Value and fetched through
            // TemplatesEngine.
            var savedPath = Path.Combine(TemplatesLocation.TemplateDownloadLocation, template.Value);

            TemplatesEngine.DownloadTemplate(template, savedPath);
            
        }
        #endregion
        #region Path Utilities (long path helper methods)

        // This method is not compatible with Path.GetDirectoryName method because this method doesn't remove "." or "..".
        public static string GetDirectoryNameLongPath(string path)
        {
            if (string.IsNullOrEmpty(path))
                return null;

            // Forward slashes become backslashes, so "C:/a/b" is handled like "C:\a\b".
            path = path.Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar);

            // Remove trailing dir separator chars.
            int length = path.Length;
            const int MinLengthToRemoveSeparator = 4;
            // Trailing separators are trimmed by shrinking length; the loop stops at a drive root
            // such as "C:\" (length 3) and at UNC-prefixed strings of 4 characters or fewer, so
            // those keep their final separator.
            for (; length > 1 && path[length - 1] == Path.DirectorySeparatorChar; --length)
            {
                if ((length == 3 && path[1] == Path.VolumeSeparatorChar)
                    || (length <= MinLengthToRemoveSeparator && (path.StartsWith(@"\\"))))
                {
                    // Do not remove dir separator char at the end of drive name.
                    break;
                }
            }
            // "C:\a\b\" becomes "C:\a\b" here, and its last separator is at index 4.
            path = path.Substring(0, length);

            // The last separator marks the parent boundary; for "C:\a\b" this gives "C:\a".
            int indexOfSeparator = path.LastIndexOf(Path.DirectorySeparatorChar);
            // For short UNC paths the server and share separators are found first, so that
            // "\\server\share" is never cut down to its server part when there is a deeper path.
            if (path.StartsWith(@"\\"))
            {
                // For "\\server\share\dir" the server separator is at 8 and the share separator at
                // 14; the last separator is also 14, so the result is "\\server\share".
                var indexOfServer = path.IndexOf(Path.DirectorySeparatorChar, 2);
                if (indexOfServer > 1)
                {
                    var indexOfShare = path.IndexOf(Path.DirectorySeparatorChar, indexOfServer + 1);
                    if (indexOfShare > indexOfServer)
                    {
                        // If indexOfSeparator == indexOfServer or shareIndex, then path is UNC.
                        // It should return null because UNC path "\\server\share" has no parent.
                        if (indexOfSeparator < indexOfShare)
                            return null;
                    }
                }
            }
            // Returns null if path is like "D:\" or "S:\share".
            else if (path.Length >= 2 && path[1] == Path.VolumeSeparatorChar && indexOfSeparator == 2)
            {
                return null;
            }

            // A relative name with no separator, or one whose only separator is at index 0, has no
            // parent and gives null.
            return indexOfSeparator <= 0 ? null : path.Substring(0, indexOfSeparator);
        }

        // This method is not compatible with Path.GetPathRoot method because GetPathRoot(@"\\?\D:\a") returns "\\?\D:\".

        /// <returns>
        /// Returns the root directory of the specified path. For short UNC path like \\server\share, the full path will be returned.
        /// Returns the empty string if path does not include root directory.
        /// </returns>
        public static string GetPathRootLongPath(string path)
        {
            // Null or empty input gives null, while a path with no root gives string.Empty;
            // callers comparing against the path see both as "not a root".
            if (string.IsNullOrEmpty(path))
                return null;

            path = path.Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar);

            // Long-prefixed paths are handled first, since they also start with two backslashes.
            if (path.StartsWith(@"\\?\") || path.StartsWith(@"\\.\"))
            {
                // If path has long UNC header (\\?\UNC\), return "\\?\UNC\server\share".
                if (path.StartsWith(@"\\?\UNC\", StringComparison.OrdinalIgnoreCase))
                {
                    var startIndex = 8; // Exclude "\\?\UNC\" part.

                    // For "\\?\UNC\server\share\a" the search starts at index 8; server ends at 14
                    // and share at 20, so the result is "\\?\UNC\server\share".
                    var serverIndex = path.IndexOf(Path.DirectorySeparatorChar, startIndex);
                    if (serverIndex < 0)
                        return path; // XP supports this syntax.

                    var shareIndex = path.IndexOf(Path.DirectorySeparatorChar, serverIndex + 1);
                    if (shareIndex < 0)
                        return path; // XP supports this syntax.
                    return path.Substring(0, shareIndex);
                }
                else
                {
                    // For "\\?\D:\a" the first separator after the prefix is at 6, so the result
                    // keeps it: "\\?\D:\".
                    var indexOfSeparator = path.IndexOf(Path.DirectorySeparatorChar, 4);
                    if (indexOfSeparator > 0)
                        return path.Substring(0, indexOfSeparator + 1);
                    else
                        return path;
                }
            }
            else if (path.StartsWith(@"\\")) // If path is short UNC.
            {
                // "\\server\share\a" gives "\\server\share"; with no share part the whole input is
                // returned.
                var indexOfServer = path.IndexOf(Path.DirectorySeparatorChar, 2);
                if (indexOfServer < 0)
                    return path;
                var indexOfShare = path.IndexOf(Path.DirectorySeparatorChar, indexOfServer + 1);
                if (indexOfShare < 0)
                    return path;
                return path.Substring(0, indexOfShare);
            }
            else if (path.Length >= 2 && path[1] == Path.VolumeSeparatorChar)
            {
                // "C:\a" gives "C:\", while a drive-relative "C:a" gives just "C:".
                return path.Length >= 3 && path[2] == Path.DirectorySeparatorChar
                           ? path.Substring(0, 3)
                           : path.Substring(0, 2);
            }
            else
            {
                // Relative paths such as "a\b" have no root.
                return string.Empty;
            }
        }
        #endregion

    }
}
