/*
 * Gathers process-wide state and helpers for building reports: format strings, Word text styles, a
 * chart XML template, license objects, shared dialog instances and a shared FirstLevels list, plus
 * small holder classes and enums. Every member is static, so any value assigned at runtime is seen
 * by all code in the process. LoadLicense must run before ApplicationInfo or LicenseInfo are read,
 * since both start as null. The helpers map resource type text to ResourceType, delete files,
 * detect locked files, count months between dates, round to significant digits and forward
 * progress to a BackgroundWorker.
 */
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows;
using TPApiSupport;
using TPDotNetDll;
using Microsoft.Office.Interop.Word;

namespace TrueBOE.Model
{
    public class Global
    {
        /// <summary>
        /// In a .NET custom format this gives the abbreviated month name, then the culture's date
        /// separator, then a four-digit year; the '/' is a separator placeholder, not a literal
        /// slash.
        /// </summary>
        public static string DateTimeFormat = "MMM/yyyy";
        public static uint TrendlineEquationDecimals = 15;
        /// <summary>
        /// The third argument is a Word paragraph style name. Title reuses 'Normal' and differs
        /// from NormalStyle only in its first two arguments. Heading 2 to Heading 4 differ from
        /// Heading 1 only in the style name and the second argument.
        /// </summary>
        public static TextConfiguration TitleStyle = new TextConfiguration(18, 1, "Normal", WdParagraphAlignment.wdAlignParagraphLeft);
        public static TextConfiguration Heading1Style = new TextConfiguration(16, 1, "Heading 1", WdParagraphAlignment.wdAlignParagraphLeft);
        public static TextConfiguration Heading2Style = new TextConfiguration(16, 0, "Heading 2", WdParagraphAlignment.wdAlignParagraphLeft);
        public static TextConfiguration Heading3Style = new TextConfiguration(16, 0, "Heading 3", WdParagraphAlignment.wdAlignParagraphLeft);
        public static TextConfiguration Heading4Style = new TextConfiguration(16, 0, "Heading 4", WdParagraphAlignment.wdAlignParagraphLeft);
        public static TextConfiguration ParagraphHeaderStyle = new TextConfiguration(16, 0, "Normal", WdParagraphAlignment.wdAlignParagraphLeft);
        public static TextConfiguration NormalStyle = new TextConfiguration(12, 0, "Normal", WdParagraphAlignment.wdAlignParagraphLeft);
        public static int Precision = 15;
        /// <summary>
        /// These are Excel-style number format codes: whole amounts with thousands separators and a
        /// dollar sign, a percentage with two decimals, and '@', which makes a cell treat its
        /// content as text.
        /// </summary>
        public static string CurrencyFormat = "$#,##0";
        public static string PercentageFormat = "#0.00%";
        public static string TextFormat = "@";
        /// <summary>
        /// Excel rejects worksheet names longer than 31 characters, so tab names must be cut to
        /// this length.
        /// </summary>
        public static int MaxWorksheetTabNamelength = 31;
        public static string FTEConstant = "160";
        /// <summary>
        /// Every token wrapped in ~!~ markers must be replaced before the text is usable. This
        /// covers the axis titles, sub chart type, input name, data points, trendline type, finding
        /// data, statistics points and chart configuration. The ChartConfiguration element is not
        /// valid JSON until its token is replaced.
        /// </summary>
        public static string ChartXMLTemplateString = @"<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>
          <Charts>
          	<Chart>
          		<GlobalSetting>
          			<GradientDegree>0.3</GradientDegree>
          			<GradientStyle>2</GradientStyle>
          			<GradientVariant>4</GradientVariant>
          		</GlobalSetting>
          		<AxisX>
          			<Title>~!~XAXISTITLE~!~</Title>
          			<GroupingType>None</GroupingType>
          			<HasMajorGridLines>True</HasMajorGridLines>
          			<CategoryType>String</CategoryType>
          			<Decimals>4</Decimals>
          			<Scale>
          				<AutoMaximum>True</AutoMaximum>
          				<AutoMinimum>True</AutoMinimum>
          				<Maximum>100</Maximum>
          				<Minimum>0</Minimum>
          			</Scale>
          		</AxisX>
          		<AxisY>
          			<Title>~!~YAXISTITLE~!~</Title>
          			<Type>Primary</Type>
          			<GroupingType>None</GroupingType>
          			<DataType>Number</DataType>
          			<Scale>
          				<AutoMaximum>True</AutoMaximum>
          				<AutoMinimum>True</AutoMinimum>
          				<Maximum>100</Maximum>
          				<Minimum>0</Minimum>
          			</Scale>
          		</AxisY>
          		<Series>
          			<DataSeries RenderAs=""XY(Scatter)"" SubChartType=""~!~SUBCHARTTYPE~!~"" SeriesName=""~!~INPUTNAME~!~"" DataType=""String"" YearData=""false"">
          				<DataPoints>~!~DATAPOINTS~!~</DataPoints>
          				<TrendLines>
          					<Enabled>True</Enabled>
          					<Type>~!~TRENDLINETYPE~!~</Type>
          					<ShowEquation>True</ShowEquation>
          					<ShowR2>True</ShowR2>
          					<Decimals>4</Decimals>
          				</TrendLines>
          				<Marker>
          					<Size>0</Size>
          				</Marker>
          			</DataSeries>
          		</Series>
          		<Legend>
          			<Enabled>True</Enabled>
          		</Legend>
               <FindingData>
                    ~!~FINDINGDATA~!~
               </FindingData>
               <StatisticsPoints>
                     ~!~STATISTICSPOINTS~!~
               </StatisticsPoints >
          		<ChartConfiguration>
          			{""chartConfiguration"":~!~CHARTCONFIGURATION~!~}
          		</ChartConfiguration>
          	</Chart>
          </Charts>";
        /// <summary>
        /// Both stay null until LoadLicense runs.
        /// </summary>
        public static ApplicationInfo ApplicationInfo = null;
        public static LicenseInfo LicenseInfo = null;
        /// <summary>
        /// Application Version for BelroTix
        /// </summary>
        public static ApplicationOwnerEnum ApplicationOwner = ApplicationOwnerEnum.TrueBOE;
        /// <summary>
        /// Show message box
        /// </summary>
        public static TrueBOEMessageBox TrueBOEMessageBox = new TrueBOEMessageBox();
        /// <summary>
        /// Each dialog is a single instance created during static initialisation and reused by
        /// every caller.
        /// </summary>
        public static TrueBOESaveFileDialog TrueBOESaveFileDialog = new TrueBOESaveFileDialog();
        public static TrueBOESaveReportDialog TrueBOESaveReportDialog = new TrueBOESaveReportDialog();
        public static TrueBOEOpenFileDialog TrueBOEOpenFileDialog = new TrueBOEOpenFileDialog();
        /// <summary>
        /// Group task or activity and its contents
        /// </summary>
        public static List<string> FirstLevels = new List<string>();
        public static class MappingAttributes
        {
            public static string Description = "Description";
        }
        public static class EquationType
        {
            public static string BestR2 = "Best R2";
            public static string Exponential = "Exponential";
            public static string Linear = "Linear";
            public static string Logarithmic = "Logarithmic";
            public static string Polynomial = "Polynomial";
            public static string Power = "Power";
        }
        public static class ReportType
        {
            public static string CLIN = "CLIN";
            public static string MappingId = "Mapping ID";
            public static string TaskId = "Task Id";
            public static string CostObject = "Cost Object";
        }

        /// <summary>
        /// This class encapsulates a JObject and its corresponding data type
        /// </summary>
        public class MappedObject
        {
            public JObject MappedJObject { get; set; }
            public Type DataType { get; set; }

            /// <summary>
            /// Constructor
            /// </summary>
            /// <param name="mappedJObject"></param>
            /// <param name="dataType"></param>
            public MappedObject(JObject mappedJObject, Type dataType)
            {
                MappedJObject = mappedJObject;
                DataType = dataType;
            }
        }

        /// <summary>
        /// This class encapsulates a string and its corresponding worksheet column index
        /// </summary>
        public class ColumnIndexName
        {
            public int Index { get; set; }
            public string Name { get; set; }

            /// <summary>
            /// Constructor
            /// </summary>
            /// <param name="index"></param>
            /// <param name="name"></param>
            public ColumnIndexName(int index, string name)
            {
                Index = index;
                Name = name;
            }
        }
        /// <summary>
        /// This class encapsulates the start row index and end row index in the Excel worksheet
        /// </summary>
        public class StartEndRow
        {
            /// <summary>
            /// -1 marks a row bound that has not been set yet, and TotalCost starts at zero.
            /// </summary>
            public int StartRow { get; set; }
            public int EndRow { get; set; }
            public double TotalCost { get; set; }
            public StartEndRow()
            {
                StartRow = -1;
                EndRow = -1;
                TotalCost = 0.0;
            }
        }
        /// <summary>
        /// ActivityMappingReportRowData is used to do sumup of each row in activity mapping report.
        /// </summary>
        public class ActivityMappingReportRowData
        {           
            public List<double> Labors { get; set; }
            public List<double> Costs { get; set; }
            public string MappingItemName { get; set; }
            public string ActivityName { get; set; }
            public ActivityMappingReportRowData()
            {
                // Both lists start empty rather than null, so values can be added at once; the two
                // names are left null.
                Labors = new List<double>();
                Costs = new List<double>();
            }
        }
        /// <summary>
        /// This method maps a resource type string to Global.ResourceType enum value
        /// </summary>
        /// <param name="resourceTypeString"></param>
        /// <returns></returns>
        public static Global.ResourceType GetResourceType(string resourceTypeString)
        {
            // If it's null or emtpy
            if (string.IsNullOrEmpty(resourceTypeString))
                return Global.ResourceType.Unknown;
            // Every comparison ignores case, so 'MATERIAL' and 'other cost' also match. Any text
            // matching none of the three names, like null or empty input, returns Unknown.
            if (string.Compare(resourceTypeString, NameDefinition.Labor, true) == 0)
                return Global.ResourceType.Labor;
            if (string.Compare(resourceTypeString, "Material", true) == 0)
                return Global.ResourceType.Material;
            if (string.Compare(resourceTypeString, "Other Cost", true) == 0)
                return Global.ResourceType.OtherCost;
            // Unknown resource type
            return Global.ResourceType.Unknown;            
        }
        /// <summary>
        /// Load license information
        /// </summary>
        public static void LoadLicense()
        {
            // ApplicationInfo must be built first because the LicenseInfo constructor reads its
            // CountryCode; it comes from the executing assembly, which is the one containing this
            // class.
            ApplicationInfo = new TPDotNetDll.ApplicationInfo(System.Reflection.Assembly.GetExecutingAssembly());
            LicenseInfo = new TPDotNetDll.LicenseInfo(LicenseManager.CPLicenseManager.FRAMEWORK_ENTITY_TYPE_BOEEXPRESS_M, ApplicationInfo.CountryCode);
        }
        /// <summary>
        /// Delete all the file with certain extension under certain path
        /// </summary>
        /// <param name="path"></param>
        /// <param name="extensionName"></param>
        public static void DeleteFiles(string path, string extensionName)
        {
            // With extensionName '.tmp' the pattern becomes '*.tmp'. Only the top directory is
            // searched, and a delete that fails throws and leaves the remaining files in place.
            string[] files = Directory.GetFiles(path, "*" + extensionName);
            foreach(string f in files)
            {
                System.IO.File.Delete(f);
            }               
        }
        /// <summary>
        /// Delete .docx and .xlsx files generated by BelroTix for certain report configuration
        /// </summary>
        /// <param name="reportConfiguration"></param>
        /// <returns></returns>
        public static string DeleteReportFiles(ReportConfiguration reportConfiguration)
        {
            // A file is only touched if its full path equals ReportPath + ReportName + extension
            // by exact, case-sensitive string comparison, so ReportPath must end with a directory
            // separator for any match.
            DirectoryInfo info = new DirectoryInfo(reportConfiguration.ReportPath);
            foreach (System.IO.FileInfo f in info.GetFiles())
            {
                // && binds tighter than ||, so each option is tested only together with its own
                // extension.
                if (reportConfiguration.UserConfiguration.Options.CreateWordReport && f.FullName == reportConfiguration.ReportPath + reportConfiguration.ReportName + NameDefinition.ExtensionDOCX ||
                    reportConfiguration.UserConfiguration.Options.CreateExcelReport && f.FullName == reportConfiguration.ReportPath + reportConfiguration.ReportName + NameDefinition.ExtensionExcel)
                {
                    // Returns at the first locked file with a message for the user; files deleted
                    // in earlier iterations stay deleted, and later files are not examined.
                    if(IsFileLocked(f.FullName))
                    {
                        return "File \"" + f.FullName + "\" is in use. Please close it first, then click \"OK\" button to continue.";                        
                    }
                    // Delete file
                    File.Delete(f.FullName);
                }
            }

            // An empty string means every matching file was deleted or none existed.
            return string.Empty;
        }
        /// <summary>
        /// Get months difference between 2 dates
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <returns></returns>
        public static int GetMonthDifference(DateTime startDate, DateTime endDate)
        {
            // Counts calendar-month boundaries and ignores days and order. For example, month 11
            // of one year to month 2 of the next gives 12 × (−1) + 11 − 2 = −3, returned as 3; two
            // dates in the same month give 0.
            return Math.Abs(12 * (startDate.Year - endDate.Year) + startDate.Month - endDate.Month);
        }
        /// <summary>
        /// This method rounds a double to n significance digits
        /// </summary>
        /// <param name="d"></param>
        /// <param name="sigDigits"></param>
        /// <returns></returns>
        public static double RoundToSignificantDigits(double d, int sigDigits)
        {
            // Zero returns early because Log10(0) is negative infinity, which would make scale
            // zero and the division 0 / 0.
            if (d == 0)
            {
                return 0;
            }
            // scale is the power of ten just above |d|, so d / scale has magnitude in [0.1, 1),
            // and rounding it to sigDigits decimals keeps that many significant digits. For
            // example, d = 1234.5 with 2 digits gives scale 10^4, 0.12345 rounds to 0.12, and the
            // result is 1200. Math.Round rounds halves to even and throws if sigDigits is outside
            // 0 to 15.
            double scale = Math.Pow(10, Math.Floor(Math.Log10(Math.Abs(d))) + 1);
            return scale * Math.Round(d / scale, sigDigits);
        }
        /// <summary>
        /// Check if a file is locked
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static bool IsFileLocked(string filename)
        {
            FileStream stream = null;
            bool flag = false;

            try
            {
                // FileShare.None makes the open fail with an IOException while another handle
                // holds the file, and that failure is read as locked. OpenOrCreate creates a
                // missing file instead of reporting it. Other exceptions, such as access denied,
                // reach the caller.
                stream = System.IO.File.Open(filename, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None);
            }
            catch (IOException)
            {
                flag = true;
            }
            finally
            {
                // The probe handle is always closed, so the check itself never leaves the file
                // held open.
                if (stream != null)
                    stream.Close();
            }
            return flag;
        }
        /// <summary>
        /// Helper method to issue the report progress when the background worker is available.
        /// </summary>
        /// <param name="backgroundWorker"></param>
        /// <param name="step"></param>
        /// <param name="progress"></param>
        public static void BackgroundWorkerReportProgress(BackgroundWorker backgroundWorker, int step, string progress)
        {
            // Progress is forwarded only when ApplicationOwner is ApplicationOwnerEnum.TrueBOE and
            // a worker was passed; otherwise the call does nothing, so callers may pass null.
            if (Global.ApplicationOwner == ApplicationOwnerEnum.TrueBOE)
            {
                if (backgroundWorker != null)
                    backgroundWorker.ReportProgress(step, (object)progress);
            }
        }
        /// <summary>
        /// Enumeration defined for BelroTix reports
        /// </summary>
        public enum SaveReportActionEnum
        {
            None,
            SaveWordExcel,
            SaveBelroTix
        }
        public enum ApplicationOwnerEnum
        {
            TrueBOE,
            TrueBOEFixture,
            Undefined
        }
        /// <summary>
        /// Action that is coupled with a message box
        /// </summary>
        public enum MessageBoxActionEnum
        {
            None,
            SaveOptions,
            ApplyGlobalSettings
        }
        public enum ProjectTypes
        {
            /// <summary>
            /// UNKNOWN is set to -1 explicitly and the other members count up from 0, so DATABASE
            /// is 2.
            /// </summary>
            UNKNOWN = -1,
            TPPRJ = 0,
            TPPRT,
            DATABASE
        }
        /// <summary>
        /// Resource type
        /// </summary>
        public enum ResourceType
        {
            /// <summary>
            /// Members take implicit values 0 to 4 in declaration order; GetResourceType returns
            /// Unknown for any text it does not match.
            /// </summary>
            Labor,
            Direct,
            Material,
            OtherCost,
            Unknown
        }
        public enum WBSReportLevelEnum
        {
            Activity,
            Resource
        }
    }
}
