/*
 * Builds the add-in's core services and turns view-model and dispenser events into Windows Forms
 * dialogs. The constructor fills one EngineBucket in a fixed order: the log manager first, because
 * every later step logs through it, then the message, file, XML, registry and command dispensers,
 * then the brain built from that bucket, then the main view model built from the brain. It then
 * subscribes the dialog handlers to the view model's events. Each dialog handler creates a form,
 * links it with the view model carried in the event args, and shows it unless a flag says not to.
 * Message handlers translate a key through the localized resources before it reaches a dialog, the
 * status bar or the log.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Windows.Forms;

using TruePlanningXLDAL;
using TruePlanningXLVM.ViewModels;
using TruePlanningXLDomain;
using TruePlanningXLBrain;
using TruePlanningXLAddin.GUI;

namespace TruePlanningXLAddin.Engine
{
    public class TpXlEngine
    {

        /// <summary>
        /// Created lazily by GetMainVM from myBrain, so it depends on GetBrains having run first.
        /// </summary>
        private MainViewModel myMainVM;
        private EngineBucket eb;
        /// <summary>
        /// Shared by the main view model, every ExcelEngine and the message handlers that pass
        /// answers and resource values back.
        /// </summary>
        private IBrain myBrain;

        /// <summary>
        /// Version tag handed to the log manager, registry bridge, brain and main view model.
        /// </summary>
        private String curTPVersion = "TruePlanning_16_4";

        public TpXlEngine()
        {
            // Setup core functionality
            this.eb = new EngineBucket();
            // Must stay first: the LogMsg calls below dereference eb.myLog.
            GetLogManager();
            this.eb.myLog.LogMsg("TruePlanningXLAddin.Engine.TPXlEngine.TpXlEngine - "
                + "Setting Msg Dispenser");
            GetMsgDispener();

            this.eb.myLog.LogMsg("TruePlanningXLAddin.Engine.TPXlEngine.TpXlEngine - "
                + "Setting FileBridge Dispenser");
            GetFileBridge();

            this.eb.myLog.LogMsg("TruePlanningXLAddin.Engine.TPXlEngine.TpXlEngine - "
                + "Setting XmlBridge Dispenser");
            GetXmlBridge();

            this.eb.myLog.LogMsg("TruePlanningXLAddin.Engine.TPXlEngine.TpXlEngine - "
                + "Setting RegBridge Dispenser");
            GetRegBridge();

            this.eb.myLog.LogMsg("TruePlanningXLAddin.Engine.TPXlEngine.TpXlEngine - "
                + "Setting CmdDispenser Dispenser");
            GetCmdDispenser();

            this.eb.myLog.LogMsg("TruePlanningXLAddin.Engine.TPXlEngine.TpXlEngine - "
                + "Getting Brains");
            // Runs after the bucket is populated, since the bucket is what Brain.GetBrains
            // receives.
            GetBrains();

            // Setup GUI Values
            this.eb.myLog.LogMsg("TruePlanningXLAddin.Engine.TPXlEngine.TpXlEngine - "
                + "Getting MainVM");
            // Must follow GetBrains, otherwise MainViewModel would be built with a null brain.
            GetMainVM();

            this.eb.myLog.LogMsg("TruePlanningXLAddin.Engine.TPXlEngine.TpXlEngine - "
                + "Setting Events");
            myMainVM.LaunchPreferencesDialogEvent += HandleLaunchPreferences;

            myMainVM.LaunchMainViewInpMetDialogEvent += HandleInpMetSelect;

            myMainVM.LaunchSetupCalibrationEvent += HandleLaunchSetupCalibration;
            myMainVM.LaunchTemporalsEvent += HandleLaunchTemporals;
            myMainVM.DirtyProjectHandlingEvent += HandleProjectDirty;
            myMainVM.DirtyExcelHandlingEvent += HandleExcelDirtyOnSave;
            myMainVM.SelectCalculatorsEvent += HandleSelectCalculators;
            myMainVM.HelpFormEvent += HandleHelpForm;
            myMainVM.LookupCalcValuesEvent += HandleLookupCalcValues;
            myMainVM.CreateProjectInfoEvent += HandleGetCreateProjectInfo;
            myMainVM.CreateInputViewPbsEvent += HandleCreateMultiPbs;
            myMainVM.ReportsEvent += HandleFavoritesReports;

        }


        public void HandleLaunchPreferences(object sender, MainViewModel_LaunchPrefsEventArgs e)
        {
            SheetSelector ssForm = new SheetSelector();
            // The view model and form are linked both ways before the modal dialog opens, so the
            // form can read and update the view model while it is shown.
            e.ssVM.SetForm(ssForm);
            ssForm.SetViewModel(e.ssVM);
            ssForm.ShowDialog();

        } // HandleLaunchPreferences

        public void HandleInpMetSelect(object sender, MainViewModel_LaunchInpMetEventArgs e)
        {
            SelInputMetricsViewModel viewModel = e.selView;
            SelInputsMetrics selInput = new SelInputsMetrics();
            selInput.SetVM(viewModel);
            viewModel.SetSelectInpMetForm(selInput);

            // When showDialog is false the form is still created and handed to the view model,
            // only not displayed.
            if (e.showDialog) selInput.ShowDialog();
        }

        public void HandleLaunchInpMetDialog(object sender, PrefsViewModel_LaunchInpMetEventArgs e)
        {
            SelInputMetricsViewModel viewModel = e.inpMetView;
            SelInputsMetrics selInput = new SelInputsMetrics();
            selInput.SetVM(viewModel);
            viewModel.SetSelectInpMetForm(selInput);
            selInput.ShowDialog();
        }

        public void HandleExcelCmd(Object sender, CmdDispenser_ExcelCmdEventArgs e)
        {
            // A new ExcelEngine is built for every command, all of them over the same brain.
            ExcelEngine myExcelEngine = new ExcelEngine(this.myBrain);
            myExcelEngine.ProcessCmd(e.mySI);
        }

        public void HandleGetResource(object sender, CmdDispener_GetResourceEventArgs e)
        {
            // The translated value is pushed into the brain instead of being returned to the
            // caller; an unknown id comes back unchanged.
            myBrain.SetResourceValue(this.GetResourceValue(e.resourceId));
        }

        /*
         * This event handler displays the Setup Calibration dialog and gets the set of
         * parameters to do a calibaration.
         */
        public void HandleLaunchSetupCalibration(object sender, MainViewModel_SetupCalibrationEventArgs e)
        {
            CalibSetupViewModel viewModel = e.calView;
            CalibSetup form = new CalibSetup();
            form.SetViewModel(viewModel);
            viewModel.InitailzeForm(form);
            // For API-driven calibration the form is wired to the view model but never shown.
            if (!e.isAPI) form.ShowDialog();

        }

        public void HandleLaunchTemporals(object sender, MainViewModel_SetupTemporalEventArgs e)
        {
            TemporalSelectedViewModel viewModel = e.tempView;
            TemporalSelect form = new GUI.TemporalSelect();
            viewModel.SetSelTemporalForm(form);
            form.SetVM(viewModel);
            if (e.showDialog) form.ShowDialog();
        }

        public void HandleProjectDirty(object sender, MainViewModel_DirtyProjectHanlingEventArgs e)
        {
            frmHandleDirtyProject form = new frmHandleDirtyProject();
            form.SetVM(e.dvm);
            form.ShowDialog();

        }

        public void HandleExcelDirtyOnSave(object sender, MainViewModel_DirtyExcelHandlingEventArgs e)
        {
            frmCalcBeforeSave form = new frmCalcBeforeSave();
            form.SetVM(e.deh);
            form.ShowDialog();

        }

        public void HandleSelectCalculators(object sender, MainViewModel_SelectCalculatorsEventArgs e)
        {
            CalculatorSelect form = new CalculatorSelect();
            e.calcView.SetSelTemporalForm(form);
            form.SetVM(e.calcView);
            if (e.showDialog) form.ShowDialog();

        }

        public void HandleHelpForm(object sender, MainViewModel_HelpFormEventArgs e)
        {
            // Set default help url
            String url = eb.myReg.GetHelpURL("TPXL");
            HelpForm form = new HelpForm();
            // Show rather than ShowDialog makes the help window modeless, so this handler returns
            // at once.
            form.Navigate(url);
            form.Show();
        }

        public void HandleLookupCalcValues(object sender, MainViewModel_LaunchLookupCalcValuesEventArgs e)
        {
            LookupCalcVal lookupNow = new LookupCalcVal();
            e.lView.SetForm(lookupNow);
            lookupNow.SetVM(e.lView);
            e.lView.UpdateFormWithData();
            lookupNow.ShowDialog();
        }


        public void HandleGetCreateProjectInfo(object sender, MainViewModel_CreateProjectInfoEventArgs e)
        {
            CreateProjectInfo frmCreate = new CreateProjectInfo(e.ciView);
            // The form receives its lists and current selections as separate arguments copied from
            // the same view model it was constructed with.
            frmCreate.SetData(e.ciView.Countries, e.ciView.CountryName, e.ciView.Escalations, e.ciView.EscName, e.ciView.PPPYears, e.ciView.ImportedEscalationNames, e.ciView.ImportedCountryDictionary, e.ciView.ImportedYearDictionary);
            frmCreate.ShowDialog();

        }

        public void HandleCreateMultiPbs(object sender, MainViewModel_CreateInputViewPbsEventArgs e)
        {
            CreateInputViewPbsForm form = new CreateInputViewPbsForm(e.view);
            e.view.SetForm(form);
            // As with the other flagged handlers, the form is attached to the view model even when
            // it is not displayed.
            if (e.showDialog) form.ShowDialog();

        }

        public void HandleFavoritesReports(object sender, MainViewModel_ReportsEventArgs e)
        {
            FavoriteReportForm favReport = new FavoriteReportForm(e.view);
            favReport.ShowDialog();

        }


        public MainViewModel GetMainVM()
        {
            // Lazy creation: repeated calls return the same instance and do not pick up a changed
            // brain.
            if (this.myMainVM == null)
            {
                this.myMainVM = new MainViewModel(this.myBrain, this.curTPVersion);
            }
            return this.myMainVM;
        }

        public IMsgDispenser GetMsgDispener()
        {
            // Handlers are attached only when the dispenser is first created, so calling this
            // again does not subscribe them twice.
            if (this.eb.myMsg == null)
            {
                // Create Dispensary and event handlers for messages processed.
                this.eb.myMsg = new MsgDispenser();
                this.eb.myMsg.SendMsgEvent += HandleMsgSent;
                this.eb.myMsg.SendStatusEvent += HandleStatusSent;
                this.eb.myMsg.LogMsgEvent += HandleLogMsg;
                this.eb.myMsg.ErrorMsgEvent += HandleErroMsg;
                this.eb.myMsg.AskYesNoEvent += HandelAskYesNo;
            }
            return this.eb.myMsg;
        }

        public IFileBridge GetFileBridge()
        {
            if (this.eb.myFB == null)
            {
                this.eb.myFB = new FileBridge();
            }
            return this.eb.myFB;
        }

        public IXmlBridge GetXmlBridge()
        {
            if (this.eb.myXB == null)
            {
                this.eb.myXB = new XmlBridge();
            }
            return this.eb.myXB;
        }

        public IRegBridge GetRegBridge()
        {
            if (this.eb.myReg == null)
            {
                this.eb.myReg = new RegBridge(this.curTPVersion);
            }

            return this.eb.myReg;
        }

        public ILogManager GetLogManager()
        {
            if (this.eb.myLog == null)
            {
                this.eb.myLog = new LogManager(curTPVersion);
            }

            return this.eb.myLog;
        }

        public ICmdDispenser GetCmdDispenser()
        {
            // Unlike the other getters, this always creates a new CmdDispenser, replaces the one
            // in the bucket and subscribes fresh handlers on each call.
            this.eb.myCmd = new CmdDispenser();
            this.eb.myCmd.ExcelCmdEvent += HandleExcelCmd;
            this.eb.myCmd.GetResEvent += HandleGetResource;

            return this.eb.myCmd;
        }

        public TruePlanningXLBrain.IBrain GetBrains()
        {

            if (this.myBrain == null)
            {
                // The brain comes from a static factory given the whole bucket; the version is set
                // only when the brain is first obtained.
                this.myBrain = Brain.GetBrains(this.eb);
                this.myBrain.SetCurTPVersion(this.curTPVersion);
            }

            return this.myBrain;

        }



        private void ConstructCode()
        {
        }

        // Display Message handle generic calls to display a message to the user
        private void HandleMsgSent(object sender,
            MsgDispenser_DisplayMsgEventArgs e)
        {
            // The incoming text is treated as a resource key; if no key matches it is shown as is.
            String outMsg = GetResourceValue(e.msg);

            MessageForm popMessage = new MessageForm();
            popMessage.SetMessage(outMsg);
            // A zero size means no maximum, so the form can grow to fit a long message.
            popMessage.MaximumSize = new Size(0,0);
            popMessage.ShowDialog();
        }

        private void HandleStatusSent(object sender,
            MsgDispenser_DisplayMsgEventArgs e)
        {
            String outMsg = GetResourceValue(e.msg);
            // Writes straight to Excel's status bar through the add-in's application object.
            Globals.ThisAddIn.Application.StatusBar = outMsg;
        }

        private void HandleLogMsg(object sender,
            MsgDispenser_DisplayMsgEventArgs e)
        {
            // Log messages go through the same translation as displayed ones before reaching the
            // log manager.
            String outMsg = GetResourceValue(e.msg);
            this.eb.myLog.LogMsg(outMsg);
        }

        private void HandleErroMsg(object sender,
            MsgDispencer_DisplayTwoPartMsgEventArgs e)
        {
            // Only the main message is translated; the details text is passed to the form
            // untouched.
            String msg = GetResourceValue(e.Msg);

            ErrorForm errForm = new ErrorForm();
            errForm.SetValues(msg, e.Details);
            errForm.ShowDialog();
        }

        private void HandelAskYesNo(object sender,
            MsgDispencer_DisplayTitledMsgEventArgs e)
        {
            AskYesNoForm askForm = new AskYesNoForm();
            askForm.SetFormTitle(e.title);
            askForm.SetMsg(e.msg);
            askForm.ShowDialog();
            // ShowDialog blocks until the user answers, so the choice is stored in the brain
            // before this handler returns to whoever raised the event.
            this.myBrain.SetYesNo(askForm.yesClicked);
        }

        /// <summary>
        /// Looks up inVal in the resource set for the current UI culture. The third argument lets
        /// the lookup fall back to parent cultures, so a key missing from a specific culture such
        /// as fr-CA can still come from fr or the neutral resources. Matching ignores case:
        /// "msgSaved" matches a key "MSGSAVED".
        /// </summary>
        private String GetResourceValue(String inVal)
        {
            String retVal = inVal;

            // Use the resource manager to get the resource set for the current UI culture
            ResourceSet resourceSet = TruePlanningXLAddin.LocalResources.TpXlRes.ResourceManager.
                GetResourceSet(System.Globalization.CultureInfo.CurrentUICulture, true, true);

            // Every entry is scanned with no early exit, so if two keys differ only in case the
            // last one enumerated wins.
            foreach (DictionaryEntry entry in resourceSet)
            {
                if (entry.Key.ToString().ToUpper() == inVal.ToUpper()) retVal = entry.Value.ToString();
            }

            return retVal;
        }


    }


}
