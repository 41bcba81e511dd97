using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using Serilog.Core;
using TPDotNetDll;

namespace EvroRix
{
    /// <summary>
    /// The program's shared state: who owns it, its options, the one workspace, the shared dialogs
    /// and the pages of the main form. Initialize builds them once, in the order they need each other.
    /// </summary>
    public class ApplicationSpace
    {
        public static GlobalDefinitions.ApplicationOwner Owner = GlobalDefinitions.ApplicationOwner.Undefined;
        public static GlobalDefinitions.ApplicationState ApplicationState = GlobalDefinitions.ApplicationState.Full;
        public static string TempFilePathFromTP = "";
        public static bool RebuildDVComboBox;
        public static bool IsLicensed;
        public static LicenseInfo LicenseInfo;
        public static ApplicationInfo ApplicationInfo;
        public static LoggingLevelSwitch LoggingLevelSwitch = new LoggingLevelSwitch();
        public static ResourceManager ApplicationResource { get { return Properties.Resources.ResourceManager; } }
        private static TruePlanningApi_16_4.Application s_comApp;

        /// <summary>The cost tool's application, made when a job first needs it.</summary>
        public static TruePlanningApi_16_4.Application ComApp
        {
            get { return s_comApp ?? (s_comApp = new TruePlanningApi_16_4.Application()); }
        }

        public static AppOptions ApplicationOptions;
        public static EvroRixMessageBox EvroRixMessageBox;
        public static EvroRixOpenFileDialog EvroRixOpenFileDialog;
        public static EvroRixSaveFileDialog EvroRixSaveFileDialog;
        public static ContextMenuStrip EvroRixMenuStrip;
        public static Workspace Workspace;
        public static ParseColumnHeaderEngine ParseColumnHeaderEngine;
        public static DataUnitConversionEngine DataUnitConversionEngine;
        public static ImportEngine ImportEngine;

        public static SaveFindingForm SaveFindingForm;
        public static SaveDataSetForm SaveDataSetForm;
        public static CalibrateFindingsForm CalibrateFindingsForm;
        public static ImportValidationForm ImportValidationForm;
        public static AddTextPropertyForm AddTextPropertyForm;

        // The hosts of the search page's WPF trees are kept as plain objects, so that this class also
        // loads where WPF is missing (Mono); only the search page touches them.
        private static object elementHostNYS;
        private static object elementHostFilter;
        public static ElementHost ElementHostNYS { get { return (ElementHost)(elementHostNYS ?? (elementHostNYS = new ElementHost())); } }
        public static ElementHost ElementHostFilter { get { return (ElementHost)(elementHostFilter ?? (elementHostFilter = new ElementHost())); } }
        public static MainDataGridUserControl MainDataGridUserControl;
        public static DistributionFinderUserControl DistributionFinderUserControl;
        public static DependencyFinderUserControl DependencyFinderUserControl;
        public static CurveFinderUserControl CurveFinderUserControl;
        public static MultiCurveFinderUserControl MultiCurveFinderUserControl;
        public static OpenFindingsUserControl OpenFindingsUserControl;
        /// <summary>The search page, or where WPF is missing (Mono) the same search without its trees.</summary>
        public static dynamic SearchUserControl;
        public static MainForm MainForm;

        public ApplicationSpace(GlobalDefinitions.ApplicationOwner owner)
        {
            Owner = owner;
        }

        /// <summary>
        /// Reads the version and licence, the options and the reference data, then builds the workspace,
        /// the dialogs and the main form. An argument "-p path" names the planner's knowledge file: an
        /// existing one is opened for editing, otherwise the findings are handed back in that folder.
        /// Returns false, after saying why, when the start cannot go on.
        /// </summary>
        public bool Initialize(string[] args)
        {
            try
            {
                ApplicationInfo = new ApplicationInfo(Assembly.GetExecutingAssembly());
                LicenseInfo = new LicenseInfo(ApplicationInfo.Name, ApplicationInfo.CountryCode);
                IsLicensed = LicenseInfo.IsLicensed;

                EvroRixMessageBox = new EvroRixMessageBox();
                EvroRixOpenFileDialog = new EvroRixOpenFileDialog();
                EvroRixSaveFileDialog = new EvroRixSaveFileDialog();
                EvroRixMenuStrip = new ContextMenuStrip();
                ApplicationOptions = new AppOptions();

                SaveFindingForm = new SaveFindingForm();
                SaveDataSetForm = new SaveDataSetForm();
                CalibrateFindingsForm = new CalibrateFindingsForm();
                AddTextPropertyForm = new AddTextPropertyForm();
                Workspace = new Workspace();
                ParseColumnHeaderEngine = new ParseColumnHeaderEngine(Workspace.DataTypes, Workspace.Countries, Workspace.SoftwareLanguages);
                DataUnitConversionEngine = new DataUnitConversionEngine(Workspace.DataTypes, Workspace.DataUnitConversions, Workspace.Countries,
                    Workspace.CVFactors, Workspace.ExchangeRates, Workspace.Escalations);
                ImportValidationForm = new ImportValidationForm();
                ImportEngine = new ImportEngine();

                MainDataGridUserControl = new MainDataGridUserControl();
                DistributionFinderUserControl = new DistributionFinderUserControl();
                DependencyFinderUserControl = new DependencyFinderUserControl();
                CurveFinderUserControl = new CurveFinderUserControl();
                MultiCurveFinderUserControl = new MultiCurveFinderUserControl();
                OpenFindingsUserControl = new OpenFindingsUserControl();
                SearchUserControl = (object)CreateSearchUserControl() ?? new PlainSearch();
                MainForm = new MainForm();
                foreach (string path in ApplicationOptions.RecentDocumentList.ToList())
                {
                    Workspace.AddRecentDocument(path, false);
                }

                if (!IsLicensed)
                {
                    EvroRixMessageBox.MessageBoxActionEnum = GlobalDefinitions.MessageBoxActionEnum.InvalidLicense;
                    EvroRixMessageBox.Show(LicenseInfo.ErrorMessage, ApplicationInfo.Description, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }

                if (args.Length == 1 && args[0].StartsWith("-p "))
                {
                    TempFilePathFromTP = args[0].Substring(3).Trim().Trim('"');
                    if (File.Exists(TempFilePathFromTP))
                    {
                        ApplicationState = GlobalDefinitions.ApplicationState.TransactionalEdit;
                        Workspace.OpenProjectFile(TempFilePathFromTP);
                    }
                    else
                    {
                        ApplicationState = GlobalDefinitions.ApplicationState.TransactionalNew;
                    }
                }
                return true;
            }
            catch (Exception ex) when (Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                MessageBox.Show(ex.Message, "EvroRix", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
        }

        /// <summary>The search page is WPF inside Windows Forms; where WPF is missing (Mono) there is none.</summary>
        private static SearchUserControl CreateSearchUserControl()
        {
            try
            {
                return NewSearchUserControl();
            }
            catch (Exception ex) when (ex is TypeLoadException || ex is FileNotFoundException)
            {
                return null;
            }
        }

        private static SearchUserControl NewSearchUserControl()
        {
            return new SearchUserControl();
        }

        public Form GetMainForm()
        {
            return MainForm;
        }
    }
}
