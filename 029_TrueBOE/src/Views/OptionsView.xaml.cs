/*
 * Edits a clone of the user options in a property grid, so the live options change only when OK is
 * pressed. On OK, a change to any of six report-affecting options marks the configuration for a
 * rerun, the clone's values are copied onto the live options and the resource column dictionary is
 * rebuilt. Editing the historical min and max setting in the grid marks a rerun at once, even if
 * the window is then cancelled. Either button reports its outcome to the main window through
 * OptionsViewResult.
 */
using System.Windows;
using TrueBOE.Model;
using Xceed.Wpf.Toolkit.PropertyGrid;
using Xceed.Wpf.Toolkit.PropertyGrid.Attributes;

namespace TrueBOE.Views
{
    public partial class OptionsView : Window
    {
        private DataEngine _dataEngine;
        private MainWindow _mainWindow;

        public PropertyGrid PropertyGrid { get { return OptionsControl; } }


        public OptionsView(DataEngine dataEngine, MainWindow mainWindow)
        {
            InitializeComponent();

            //Get the reference.
            _dataEngine = dataEngine;
            _mainWindow = mainWindow;

            // The grid edits a copy, so Cancel can discard changes just by closing.
            OptionsControl.SelectedObject = _dataEngine.ReportConfiguration.UserConfiguration.Options.Clone();
        }

        private void OK_Click(object sender, RoutedEventArgs e)
        {
            Options newOptions = (Options)OptionsControl.SelectedObject;
            Options baseOptions = _dataEngine.ReportConfiguration.UserConfiguration.Options;

            // Rerun is only ever set here, never cleared, so a rerun already pending stays
            // pending.
            if (baseOptions.ShowCEREquation != newOptions.ShowCEREquation
                || baseOptions.ShowHistoricalData != newOptions.ShowHistoricalData
                || baseOptions.ShowHistoricalDataStatistics != newOptions.ShowHistoricalDataStatistics
                || baseOptions.EquationType != newOptions.EquationType
                || baseOptions.ExecutableExcel != newOptions.ExecutableExcel
                || baseOptions.CostDrivers != newOptions.CostDrivers)
            {
                _dataEngine.ReportConfiguration.Rerun = true;
            }
            // Copying into the existing object keeps every holder of the live Options reference in
            // sync.
            baseOptions.Copy(newOptions);

            //Components are created dynamically based on options selected. If options are changed
            //the resource table columns need to be updated.
            _dataEngine.ReportConfiguration.CreateReportTableResourcesColumnDict();

            _mainWindow.OptionsViewResult = true;
            Close();
        }


        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            _mainWindow.OptionsViewResult = false;
            Close();
        }

        private void OptionsControl_PropertyValueChanged(object sender, PropertyValueChangedEventArgs e)
        {
            // The category and display name are matched as text, so these strings must equal what
            // the grid shows for that property.
            PropertyItem p1 = (PropertyItem)e.OriginalSource;
            if (p1.Category == "CER Chart")
            {
                if (p1.DisplayName == "Use Historical Data Min and Max")
                {
                    _dataEngine.ReportConfiguration.Rerun = true;
                }
            }
        }
    }
}
