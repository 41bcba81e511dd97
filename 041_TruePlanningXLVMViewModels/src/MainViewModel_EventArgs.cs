/*
 * Event argument types that carry a child view model from the main view model to the handler of
 * the matching dialog. Some also carry a flag that is fixed when the object is created.
 */
using System;

namespace TruePlanningXLVM.ViewModels
{
    /// <summary>
    /// The view model is set once through the constructor and cannot be reassigned, because the
    /// setter is private.
    /// </summary>
    public class MainViewModel_LaunchPrefsEventArgs : EventArgs
    {
        public MainViewModel_LaunchPrefsEventArgs(SheetSelectorViewModel inView)
        {
            this.ssVM = inView;
        }

        public SheetSelectorViewModel ssVM { get; private set; }
    }

    public class MainViewModel_LaunchInpMetEventArgs : EventArgs
    {
        /// <summary>
        /// Both values are fixed at construction. The handler reads showDialog alongside the view
        /// model.
        /// </summary>
        public MainViewModel_LaunchInpMetEventArgs(SelInputMetricsViewModel inView, bool inShowDialog)
        {
            this.selView = inView;
            this.showDialog = inShowDialog;
        }

        public SelInputMetricsViewModel selView { get; private set; }
        public bool showDialog { get; private set; }
    }

    /// <summary>
    /// Msg is a public field, so any handler can read or replace it.
    /// </summary>
    public class MainViewModel_SetMenuStatusEventArgs : EventArgs
    {
        public string Msg;
        public MainViewModel_SetMenuStatusEventArgs(string inMsg)
        {
            Msg = inMsg;
        }
    }

    /// <summary>
    /// isAPI is passed through unchanged. The CalibSetupViewModel it accompanies can be filled
    /// either through InitailzeForm with a form or through SetDataFromAPI without one.
    /// </summary>
    public class MainViewModel_SetupCalibrationEventArgs : EventArgs
    {
        public MainViewModel_SetupCalibrationEventArgs(CalibSetupViewModel inView, bool inIsAPI)
        {
            this.calView = inView;
            this.isAPI = inIsAPI;
        }

        public CalibSetupViewModel calView { get; private set; }

        public bool isAPI { get; private set; }
    }

    public class MainViewModel_SetupTemporalEventArgs : EventArgs
    {
        public MainViewModel_SetupTemporalEventArgs(TemporalSelectedViewModel inView, bool inShowDialog)
        {
            this.tempView = inView;
            this.showDialog = inShowDialog;
        }

        public TemporalSelectedViewModel tempView { get; private set; }
        public bool showDialog { get; private set; }
    }

    /// <summary>
    /// dvm is a public field rather than a read-only property, so handlers can swap the view model.
    /// </summary>
    public class MainViewModel_DirtyProjectHanlingEventArgs : EventArgs
    {
        public DirtyProjectHandlerViewModel dvm;
        public MainViewModel_DirtyProjectHanlingEventArgs(DirtyProjectHandlerViewModel inVM)
        {
            dvm = inVM;
        }
    }

    public class MainViewModel_DirtyExcelHandlingEventArgs : EventArgs
    {
        public DirtyExcelHandlerViewModel deh;
        public MainViewModel_DirtyExcelHandlingEventArgs(DirtyExcelHandlerViewModel inDeh)
        {
            deh = inDeh;
        }
    }

    /// <summary>
    /// calcView is a writable public field, while showDialog can be set only through the
    /// constructor.
    /// </summary>
    public class MainViewModel_SelectCalculatorsEventArgs : EventArgs
    {
        public MainViewModel_SelectCalculatorsEventArgs(CalculatorSelectedViewModel inView, bool inShowDialog)
        {
            this.calcView = inView;
            this.showDialog = inShowDialog;
        }

        public CalculatorSelectedViewModel calcView;
        public bool showDialog { get; private set; }
    }

    /// <summary>
    /// Like the lookup and reports argument types below, this exposes its view model as a public
    /// field with no flag.
    /// </summary>
    public class MainViewModel_HelpFormEventArgs : EventArgs
    {
        public MainViewModel_HelpFormEventArgs(HelpFormViewModel inView)
        {
            this.lView = inView;
        }

        public HelpFormViewModel lView;
    }

    public class MainViewModel_LaunchLookupCalcValuesEventArgs : EventArgs
    {
        public MainViewModel_LaunchLookupCalcValuesEventArgs(LookupCalcValViewModel inView)
        {
            this.lView = inView;
        }

        public LookupCalcValViewModel lView;
    }

    public class MainViewModel_CreateProjectInfoEventArgs : EventArgs
    {
        public MainViewModel_CreateProjectInfoEventArgs(CreateProjectInfoViewModel inView)
        {
            this.ciView = inView;
        }
        public CreateProjectInfoViewModel ciView;
    }

    public class MainViewModel_CreateInputViewPbsEventArgs : EventArgs
    {
        /// <summary>
        /// The parameters have the same names as the properties, so this. is needed to assign the
        /// properties and not the parameters.
        /// </summary>
        public MainViewModel_CreateInputViewPbsEventArgs(InputViewPbsViewModel view, bool showDialog)
        {
            this.view = view;
            this.showDialog = showDialog;
        }

        public bool showDialog { get; private set; }
        public InputViewPbsViewModel view { get; private set; }
    }

    public class MainViewModel_ReportsEventArgs : EventArgs
    {
        public MainViewModel_ReportsEventArgs(ReportsViewModel inView)
        {
            this.view = inView;
        }

        public ReportsViewModel view;
    }
}
