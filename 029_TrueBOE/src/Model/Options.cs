using System.ComponentModel;
using Newtonsoft.Json;
using Xceed.Wpf.Toolkit.PropertyGrid.Attributes;

namespace TrueBOE.Model
{
    /// <summary>
    /// The user's report options: edited in the Options view's property grid and saved with the user configuration.
    /// </summary>
    public class Options
    {
        [Category("Report"), DisplayName("Create Word Report"), PropertyOrder(1)]
        public bool CreateWordReport { get; set; }

        [Category("Report"), DisplayName("Create Excel Report"), PropertyOrder(2)]
        public bool CreateExcelReport { get; set; }

        [Category("Report"), DisplayName("Executable Excel"), PropertyOrder(3)]
        public bool ExecutableExcel { get; set; }

        [Category("Report"), DisplayName("Report Type"), PropertyOrder(4)]
        public string ReportType { get; set; }

        [Category("Report"), DisplayName("Group by First Level"), PropertyOrder(5)]
        public bool FirstLevel { get; set; }

        [Category("Report"), DisplayName("Activity Table of Contents"), PropertyOrder(6)]
        public bool ActivityTOC { get; set; }

        [Category("Report"), DisplayName("Include Input Differences"), PropertyOrder(7)]
        public bool IncludeInputDiff { get; set; }

        [Category("Report"), DisplayName("Cost Drivers"), PropertyOrder(8)]
        public string CostDrivers { get; set; }

        [Category("Summary"), DisplayName("Show Summary in Word Report"), PropertyOrder(1)]
        public bool ShowSummaryInWordReport { get; set; }

        [Category("Summary"), DisplayName("Show Cost in Summary"), PropertyOrder(2)]
        public bool ShowCostInSummary { get; set; }

        [Category("Summary"), DisplayName("Show Labor Cost"), PropertyOrder(3)]
        public bool ShowLaborCost { get; set; }

        [Category("Summary"), DisplayName("Show Total Cost"), PropertyOrder(4)]
        public bool ShowTotalCost { get; set; }

        [Category("CER Chart"), DisplayName("Equation Type"), PropertyOrder(1)]
        public string EquationType { get; set; }

        [Category("CER Chart"), DisplayName("Show CER Equation"), PropertyOrder(2)]
        public bool ShowCEREquation { get; set; }

        [Category("CER Chart"), DisplayName("Show Chart"), PropertyOrder(3)]
        public bool ShowChart { get; set; }

        [Category("CER Chart"), DisplayName("Show Historical Data"), PropertyOrder(4)]
        public bool ShowHistoricalData { get; set; }

        [Category("CER Chart"), DisplayName("Show Historical Data Statistics"), PropertyOrder(5)]
        public bool ShowHistoricalDataStatistics { get; set; }

        [Category("CER Chart"), DisplayName("Show Historical Data Table"), PropertyOrder(6)]
        public bool ShowHistoricalDataTable { get; set; }

        [Category("Finding Data"), DisplayName("Show Cost Object Finding Data"), PropertyOrder(1)]
        public bool ShowCostObjectFindingData { get; set; }

        [Category("Finding Data"), DisplayName("Show Input Finding Data"), PropertyOrder(2)]
        public bool ShowInputFindingData { get; set; }

        [Category("BelroTix"), DisplayName("Export DDR File"), PropertyOrder(1)]
        public bool BelroTixExportDDR { get; set; }

        [Category("BelroTix"), DisplayName("Export BUR File"), PropertyOrder(2)]
        public bool BelroTixExportBUR { get; set; }

        [Category("BelroTix"), DisplayName("Export CSV File"), PropertyOrder(3)]
        public bool BelroTixExportCSV { get; set; }

        /// <summary>Set from the selected mapping (UserConfiguration.SelectMappingName), not by the user.</summary>
        [Browsable(false)]
        public bool HasMapping { get; set; }

        /// <summary>Set when the mapping holds user defined tasks (DataEngine), not by the user.</summary>
        [Browsable(false)]
        public bool UserDefinedTask { get; set; }

        public Options()
        {
            Clear();
        }

        /// <summary>Back to the defaults.</summary>
        public void Clear()
        {
            CreateWordReport = true;
            CreateExcelReport = true;
            ExecutableExcel = false;
            ReportType = Global.ReportType.CostObject;
            FirstLevel = false;
            ActivityTOC = false;
            IncludeInputDiff = false;
            CostDrivers = NameDefinition.SingleCostDriver;
            ShowSummaryInWordReport = true;
            ShowCostInSummary = true;
            ShowLaborCost = true;
            ShowTotalCost = true;
            EquationType = Global.EquationType.BestR2;
            ShowCEREquation = true;
            ShowChart = true;
            ShowHistoricalData = true;
            ShowHistoricalDataStatistics = true;
            ShowHistoricalDataTable = true;
            ShowCostObjectFindingData = true;
            ShowInputFindingData = true;
            BelroTixExportDDR = true;
            BelroTixExportBUR = true;
            BelroTixExportCSV = true;
            HasMapping = false;
            UserDefinedTask = false;
        }

        public Options Clone()
        {
            return (Options)MemberwiseClone();
        }

        /// <summary>Takes every option of the other object.</summary>
        public void Copy(Options other)
        {
            foreach (var property in typeof(Options).GetProperties())
            {
                property.SetValue(this, property.GetValue(other));
            }
        }
    }
}
