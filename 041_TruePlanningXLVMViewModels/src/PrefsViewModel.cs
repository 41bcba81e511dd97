/*
 * Connects a preferences dialog view (ITpXlPrefs) to an IBrain that supplies and stores the
 * Preferences object. The constructor fetches preferences from the brain and seeds the view. OK
 * copies the form values into the preferences, pushes them to the brain, saves and closes. Cancel
 * only closes. The input/metric and calibration sub-dialogs are launched by raising events that
 * carry a child view model. The child's cancel flag is read right after the event, so a subscriber
 * must show the dialog and return only once it has closed.
 */
using System;
using System.Runtime.CompilerServices;
using TruePlanningXLBrain;
using TruePlanningXLDomain;

namespace TruePlanningXLVM.ViewModels
{
     /// <summary>
     /// Carries the prepared input/metric selection view model to whichever subscriber displays its
     /// dialog.
     /// </summary>
     public class PrefsViewModel_LaunchInpMetEventArgs : EventArgs
    {
        public PrefsViewModel_LaunchInpMetEventArgs(SelInputMetricsViewModel inView)
        {
            inpMetView = inView;
        }

        public SelInputMetricsViewModel
            inpMetView { get; private set; }
    }

    /// <summary>
    /// Carries the prepared calibration setup view model to whichever subscriber displays its
    /// dialog.
    /// </summary>
    public class PrefsViewModel_LaunchCalibrationSetupEventArgs : EventArgs
    {
        public PrefsViewModel_LaunchCalibrationSetupEventArgs(CalibSetupViewModel inView)
        {
            calibView = inView;
        }

        public CalibSetupViewModel
            calibView { get; private set; }
    }

    public class PrefsViewModel
    {
        private Preferences myPrefs;
        /// <summary>
        /// Stays null after the no-GUI constructor, so OKClicked and CancelClicked need SetGUIView
        /// to be called first.
        /// </summary>
        private ITpXlPrefs myView;
        private IBrain myBrain;
        private string curTPVersion;

        /// <summary>
        /// Starts true in both constructors; only OKClicked sets it to false.
        /// </summary>
        public bool isCancled
        {
            get; set;
        }

        public event EventHandler<PrefsViewModel_LaunchInpMetEventArgs> LaunchInpMetDialogEvent;
        public event EventHandler<PrefsViewModel_LaunchCalibrationSetupEventArgs> LaunchCalibrationSetupEvent;

        public PrefsViewModel(ITpXlPrefs inView, IBrain inBrain, string inTPVersion)
        {
            myView = inView;
            myBrain = inBrain;
            myPrefs = myBrain.GetPreferences();
            curTPVersion = inTPVersion;
            myView.SetDefaultValues(myPrefs);
            isCancled = true;
        }

        // for no GUI - may be needed......
        public PrefsViewModel(IBrain inBrain, string inTPVersion)
        {

            myView = null;
            myBrain = inBrain;
            myPrefs = myBrain.GetPreferences();
            curTPVersion = inTPVersion;
            isCancled = true;
        }

        /// <summary>
        /// The child is built with inNoPrefsExist false, so its own Cancel is allowed to close the
        /// dialog.
        /// </summary>
        public void InputMetricsSelectClicked()
        {
            LogMsg("Frm_Msg_Label");
            LogMsg("Frm_Msg_Label");
            LogMsg("Starting InputMetricSelectClicked - not using resource");
            try
            {
                SelInputMetricsViewModel selInpMetVM = new SelInputMetricsViewModel(curTPVersion, false);

                // normal configure
                selInpMetVM.ConfigureVM(myPrefs.selectedImpMet, myBrain);

                // With no subscriber, the child keeps IsCanceled true from its constructor, and
                // the saved selection is left unchanged.
                if(LaunchInpMetDialogEvent != null)
                {
                    LaunchInpMetDialogEvent(this, new PrefsViewModel_LaunchInpMetEventArgs(selInpMetVM));
                }

                if (!selInpMetVM.IsCanceled)
                {
                    // Updates the brain's in-memory preferences only; this method writes no file.
                    myPrefs.selectedImpMet = selInpMetVM.GetSetInpMetData();
                    myBrain.UpdatePreferences(myPrefs);
                }
            }
            catch (System.Exception ex)
            {
                LogMsg(ex.ToString());
                SendMsg(ex.ToString());
            }
        }

        public void OKClicked()
        {
            // get the values selected on the form and save them to preferences
            myView.GetValues(ref myPrefs);
            myBrain.UpdatePreferences(myPrefs);
            SaveData();

            myView.CloseDialog();
            isCancled = false;
        }

        public void CancelClicked()
        {
            // don't save form data - just close the dialog
            myView.CloseDialog();
            isCancled = true;
        }

        public void CreateCOSheets()
        {
            myBrain.CreateCOSheets();
            LogMsg("PrefsViewModel.CreateCOSheets start");
            LogMsg("PrefsViewModel.CreateCOSheets end");
        }

        public void CalibrationSetupClicked()
        {
            try
            {
                LogMsg("Calibration Setup clicked");
                // Built from the current preferences so the dialog opens with the stored
                // calibration settings.
                CalibSetupViewModel calibVM = new CalibSetupViewModel(myPrefs, myBrain);
                if (LaunchCalibrationSetupEvent != null)
                {
                    LaunchCalibrationSetupEvent(this, new PrefsViewModel_LaunchCalibrationSetupEventArgs(calibVM));
                }
                // get the values selected and update the prefs
                if (!calibVM.Cancled)
                {
                    // Nine calibration fields are copied, then pushed to the brain before any
                    // columns are created.
                    myPrefs.CalibrationCO_A = calibVM.CalibCO_A;
                    myPrefs.CalibrationCO_B = calibVM.CalibCO_B;
                    myPrefs.CalibrationCO_Metric = calibVM.CalibCO_Metric;
                    myPrefs.CalibrationInput_A = calibVM.CalibInputA;
                    myPrefs.CalibrationInput_B = calibVM.CalibInputB;
                    myPrefs.CalibrationMetric = calibVM.CalibMetric;
                    myPrefs.CalibrationTolerance = calibVM.CalibTolerance;
                    myPrefs.CalibrationMaxTries = calibVM.CalibMaxTries;
                    myPrefs.DoubleCalib = calibVM.DoubleCalibCLicked;

                    myBrain.UpdatePreferences(myPrefs);

                    // Columns are created only when the dialog was accepted and its create-columns
                    // option was set.
                    if (calibVM.CreateColumnsClicked)
                    {
                        calibVM.CreateColumns();
                    }
                }
            }
            catch (System.Exception ex)
            {
                LogMsg(ex.ToString());
                SendMsg(ex.ToString());
            }
        }

        public void LoadPreferenceDialogData()
        {
            LoadPreferences();
        }

        /// <summary>
        /// Attaches a view later, for example after the no-GUI constructor, and fills it from the
        /// current preferences.
        /// </summary>
        public void SetGUIView(ITpXlPrefs inView)
        {
            myView = inView;
            myView.SetDefaultValues(myPrefs);
        }

        /// <summary>
        /// Replaces the local preferences only; neither the brain nor the view is updated.
        /// </summary>
        public void SetPreferecesData(Preferences inPrefs)
        {
            myPrefs = inPrefs;
        }
        
        /// <summary>
        /// Used by calling app to get the preferences that may have been
        /// modified by the operation
        /// </summary>
        /// <returns></returns>
        public Preferences GetPreferences()
        {
            return myPrefs;
        }

        private void LoadPreferences()
        {
            // myPrefs is not reassigned here and keeps the object fetched earlier.
            myBrain.LoadPreferences();
        }

        private void SaveData()
        {
            myBrain.SavePreferenceData();
        }

        private void SendMsg(string msg)
        {
            myBrain.SendMsg(msg);
        }
        private void SendStatus(string status)
        {
            myBrain.SendStatus(status);
        }
        private void LogMsg(string msg)
        {
            myBrain.LogMsg(msg);
        }
    }
}
