/*
 * Provides shared helpers for a WinForms charting UI. It caches version strings and registry paths
 * derived from the executing assembly's file version, and maps property-grid item paths to native
 * string-resource ids. Localized text comes from LoadString on the handle in ResourceDllPtr,
 * falling back to caller-supplied English text when nothing is loaded. The trendline flag
 * converters build on that text lookup. Other members save a dialog position under the current
 * user's registry hive, convert values culture-invariantly, format doubles, reset chart zoom and
 * copy a chart image to the clipboard. A SplitContainer subclass swaps the splitter cursors for
 * plain resize arrows.
 */
using Krypton.Toolkit;
using Microsoft.Win32;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Cursor = System.Windows.Forms.Cursor;

namespace VelvoMex
{
    public static class Globals
    {
        /// <summary>
        /// A resource ptr to the native dll
        /// </summary>
        private static IntPtr _resourceDllPtr = (IntPtr)0;
        /// <summary>
        /// Module handle that GetDisplayName passes to LoadString; it stays zero until a caller
        /// assigns it.
        /// </summary>
        public static IntPtr ResourceDllPtr
        {
            get { return _resourceDllPtr; }
            set { _resourceDllPtr = value; }
        }

        /// <summary>
        /// failed to set file name
        /// </summary>
        public const int E_LRESULT_FAILED = 1;

        /// <summary>
        /// succeeded to set file name
        /// </summary>
        public const int E_LRESULT_OK = 0;

        /// <summary>
        /// Shared, writable background colour; the HTML hex string is parsed once when the class is
        /// first used.
        /// </summary>
        public static Color ChartAreaBackColor = ColorTranslator.FromHtml("#E3E3E3");

        /// <summary>
        /// This should be the same values as the native side.
        /// </summary>
        private static string _majorVersion = null;
        private static string _minorVersion = null;
        /// <summary>
        /// Suffixes appended to an item path to form keys in PropertyGridItemNameResourceIdDict,
        /// such as "Legend.Show.DisplayName". Changing either one after the dictionary is filled
        /// makes later lookups miss, and GetPropertyGridItemResourceId then returns 0.
        /// </summary>
        public static string PropertyGridItemDisplayName = ".DisplayName";
        public static string PropertyGridItemDescription = ".Description";


        /// <summary>
        /// This returns and caches True Planning major version
        /// </summary>
        public static string MajorVersion
        {
            get
            {
                if (string.IsNullOrEmpty(_majorVersion))
                {
                    // Reads the file version resource of the assembly's file on disk, not the
                    // assembly version. The result is cached as text, so later calls skip the file
                    // read.
                    _majorVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart.ToString();
                }
                return _majorVersion;
            }
        }

        /// <summary>
        /// This returns and caches True Planning minor version
        /// </summary>
        public static string MinorVersion
        {
            get
            {
                if (string.IsNullOrEmpty(_minorVersion))
                {
                    // Same lookup as MajorVersion but takes the minor part; both values feed the
                    // registry path below.
                    _minorVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart.ToString();
                }
                return _minorVersion;
            }
        }

        /// <summary>
        /// This Dictionary contains the list of resource IDs that correspond
        /// to the property grid element.
        /// The string in the key generated via this.Name + "." + GridItemType
        /// example: tab1Chart.Legend.DisplayName
        /// example: tab1Chart.Legend.Description
        /// </summary>
        private static Dictionary<string, UInt32> _propertyGridItemNameResourceIdDict;
        public static Dictionary<string, UInt32> PropertyGridItemNameResourceIdDict
        {
            get
            {
                // Filled lazily. The Count check runs on every access, so if a caller clears the
                // returned dictionary, the next access refills it. If a caller adds a single entry
                // to an empty dictionary, refilling is skipped and the other keys stay missing.
                if (_propertyGridItemNameResourceIdDict == null)
                {
                    _propertyGridItemNameResourceIdDict = new Dictionary<string, uint>();
                }

                if (_propertyGridItemNameResourceIdDict.Count == 0)
                {
                    // Each visible item gets a DisplayName/Description pair of resource ids. The
                    // Trendline.Type.* entries carry only a DisplayName, and their ids are the
                    // same literals that the trendline converters pass to GetDisplayName.
                    _propertyGridItemNameResourceIdDict.Add("Legend" + PropertyGridItemDisplayName, 0x67C0);
                    _propertyGridItemNameResourceIdDict.Add("Legend" + PropertyGridItemDescription, 0x67C1);
                    _propertyGridItemNameResourceIdDict.Add("Legend.Show" + PropertyGridItemDisplayName, 0x67C2);
                    _propertyGridItemNameResourceIdDict.Add("Legend.Show" + PropertyGridItemDescription, 0x67C3);
                    _propertyGridItemNameResourceIdDict.Add("Title" + PropertyGridItemDisplayName, 0x67C4);
                    _propertyGridItemNameResourceIdDict.Add("Title" + PropertyGridItemDescription, 0x67C5);
                    _propertyGridItemNameResourceIdDict.Add("Title.FontSize" + PropertyGridItemDisplayName, 0x67C6);
                    _propertyGridItemNameResourceIdDict.Add("Title.FontSize" + PropertyGridItemDescription, 0x67C7);
                    _propertyGridItemNameResourceIdDict.Add("Title.Name" + PropertyGridItemDisplayName, 0x67C8);
                    _propertyGridItemNameResourceIdDict.Add("Title.Name" + PropertyGridItemDescription, 0x67C9);
                    _propertyGridItemNameResourceIdDict.Add("Trendline" + PropertyGridItemDisplayName, 0x67CA);
                    _propertyGridItemNameResourceIdDict.Add("Trendline" + PropertyGridItemDescription, 0x67CB);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Display Uncertainty" + PropertyGridItemDisplayName, 0x67CC);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Display Uncertainty" + PropertyGridItemDescription, 0x67CD);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Display Current Value" + PropertyGridItemDisplayName, 0x684D);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Display Current Value" + PropertyGridItemDescription, 0x684E);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Show R Square" + PropertyGridItemDisplayName, 0x67CE);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Show R Square" + PropertyGridItemDescription, 0x67CF);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Show Trendline Equation" + PropertyGridItemDisplayName, 0x67D0);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Show Trendline Equation" + PropertyGridItemDescription, 0x67D1);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Type" + PropertyGridItemDisplayName, 0x67D2);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Type" + PropertyGridItemDescription, 0x67D3);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Type.None" + PropertyGridItemDisplayName, 0x67D4);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Type.Exponential" + PropertyGridItemDisplayName, 0x67D5);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Type.Linear" + PropertyGridItemDisplayName, 0x67D6);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Type.Logarithmic" + PropertyGridItemDisplayName, 0x67D7);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Type.Polynomial" + PropertyGridItemDisplayName, 0x67D8);
                    _propertyGridItemNameResourceIdDict.Add("Trendline.Type.Power" + PropertyGridItemDisplayName, 0x67D9);
                    _propertyGridItemNameResourceIdDict.Add("X Axis" + PropertyGridItemDisplayName, 0x67DA);
                    _propertyGridItemNameResourceIdDict.Add("X Axis" + PropertyGridItemDescription, 0x67DB);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Grid Lines" + PropertyGridItemDisplayName, 0x67DC);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Grid Lines" + PropertyGridItemDescription, 0x67DD);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Grid Lines.Auto" + PropertyGridItemDisplayName, 0x67DE);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Grid Lines.Auto" + PropertyGridItemDescription, 0x67DF);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Grid Lines.Interval" + PropertyGridItemDisplayName, 0x67E0);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Grid Lines.Interval" + PropertyGridItemDescription, 0x67E1);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Value" + PropertyGridItemDisplayName, 0x67E2);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Value" + PropertyGridItemDescription, 0x67E3);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Value.Auto" + PropertyGridItemDisplayName, 0x67E4);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Value.Auto" + PropertyGridItemDescription, 0x67E5);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Value.Min" + PropertyGridItemDisplayName, 0x67E6);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Value.Min" + PropertyGridItemDescription, 0x67E7);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Value.Max" + PropertyGridItemDisplayName, 0x67E8);
                    _propertyGridItemNameResourceIdDict.Add("X Axis.Value.Max" + PropertyGridItemDescription, 0x67E9);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis" + PropertyGridItemDisplayName, 0x67EA);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis" + PropertyGridItemDescription, 0x67EB);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Grid Lines" + PropertyGridItemDisplayName, 0x67EC);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Grid Lines" + PropertyGridItemDescription, 0x67ED);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Grid Lines.Auto" + PropertyGridItemDisplayName, 0x67EE);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Grid Lines.Auto" + PropertyGridItemDescription, 0x67EF);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Grid Lines.Interval" + PropertyGridItemDisplayName, 0x67F0);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Grid Lines.Interval" + PropertyGridItemDescription, 0x67F1);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Value" + PropertyGridItemDisplayName, 0x67F2);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Value" + PropertyGridItemDescription, 0x67F3);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Value.Auto" + PropertyGridItemDisplayName, 0x67F4);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Value.Auto" + PropertyGridItemDescription, 0x67F5);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Value.Min" + PropertyGridItemDisplayName, 0x67F6);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Value.Min" + PropertyGridItemDescription, 0x67F7);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Value.Max" + PropertyGridItemDisplayName, 0x67F8);
                    _propertyGridItemNameResourceIdDict.Add("Y Axis.Value.Max" + PropertyGridItemDescription, 0x67F9);
                }

                return _propertyGridItemNameResourceIdDict;
            }
        }

        public static UInt32 GetPropertyGridItemResourceId(string propertyGridItemName)
        {
            // Unknown or renamed item paths yield 0 instead of throwing, so callers can treat 0 as
            // "no localized text".
            if (PropertyGridItemNameResourceIdDict.ContainsKey(propertyGridItemName))
            {
                return PropertyGridItemNameResourceIdDict[propertyGridItemName];
            }
            return 0;
        }

        private static string _truePlanningRegistryPath = null;
        public static string TruePlanningRegistryPath
        {
            get
            {
                if (string.IsNullOrEmpty(_truePlanningRegistryPath))
                {
                    // HKEY_CURRENT_USER\Software\Example Vendor\TruePlanning_16_4
                    _truePlanningRegistryPath = @"Software\Example Vendor\TruePlanning_" + MajorVersion + "_" + MinorVersion;
                }
                return _truePlanningRegistryPath;
            }
        }
        private static string _truePlannerRegistryPath = null;
        public static string TruePlannerRegistryPath
        {
            get
            {
                if (string.IsNullOrEmpty(_truePlannerRegistryPath))
                {
                    // Software\Example Vendor\TruePlanning_16_4\Client\TruePlanner
                    _truePlannerRegistryPath = Path.Combine(TruePlanningRegistryPath, "Client", "TruePlanner");
                }
                return _truePlannerRegistryPath;
            }
        }

        private static bool _costObjectFindingEnabled = false;
        public static bool CostObjectFindingEnabled
        {
            get
            {
                _costObjectFindingEnabled = true;

                return _costObjectFindingEnabled;
            }
        }

        public static void SetDialogStartPosition(Point startPosition)
        {
            // Software\Example Vendor\TruePlanning\Client\TruePlanner\Workspace\Dialogs\TrendlineDlg
            string truePlannerRegistryPath = Path.Combine(TruePlannerRegistryPath, "Workspace", "Dialogs", "TrendlineDlg");

            // Opened writable but never created. If the key does not exist, the position is
            // silently not saved.
            RegistryKey key = Registry.CurrentUser.OpenSubKey(truePlannerRegistryPath, true);
            if (key == null)
                return;

            // SetValue with an int stores each value as a registry DWORD.
            key.SetValue("StartX", startPosition.X);
            key.SetValue("StartY", startPosition.Y);
        }

        public static Point GetDialogStartPosition()
        {
            // The default (0,0) is returned when the key is missing, and each coordinate also
            // falls back to 0 when its value is absent.
            Point startPosition = new Point();

            // Software\Example Vendor\TruePlanning\Client\TruePlanner\Workspace\Dialogs\TrendlineDlg
            string truePlannerRegistryPath = Path.Combine(TruePlannerRegistryPath, "Workspace", "Dialogs", "TrendlineDlg");

            RegistryKey key = Registry.CurrentUser.OpenSubKey(truePlannerRegistryPath, false);
            if (key == null)
                return startPosition;

            // Convert.ToInt32 accepts either a DWORD or a numeric string, so values written by
            // other code in either form still read back.
            startPosition.X = Convert.ToInt32(key.GetValue("StartX", 0));
            startPosition.Y = Convert.ToInt32(key.GetValue("StartY", 0));

            return startPosition;
        }
        
        public static string GetDisplayName(uint resourceId, string defaultString)
        {
            IntPtr hResource = Globals.ResourceDllPtr;

            // Fixed 8192-character buffer; longer resource strings come back cut to the capacity
            // LoadString is given.
            StringBuilder displayNameBuffer = new StringBuilder(8192);

            // The result is the number of characters copied. Zero means no string was found for
            // the id in that module, so defaultString is kept.
            int nBytes = NativeMethods.LoadString(hResource, resourceId, displayNameBuffer, displayNameBuffer.Capacity);
            string value = defaultString;
            if (nBytes > 0)
            {
                value = displayNameBuffer.ToString(0, nBytes);
            }
            return value;
        }

        // This method converts a string representation of a TrendlineType flags enum values into an actual enum.
        public static Object TrendlineTypeConvertFrom(Object value)
        {
            // Tokens are compared exactly: case-sensitive and untrimmed. A space after ';' stops a
            // name from matching. Example: "Linear;Power" gives Linear | Power, while "Linear;
            // Power" gives only Linear.
            List<string> valueList = value.ToString().Split(';').ToList();
            List<TrendlineTypeEnum> enumsList = new List<TrendlineTypeEnum>();

            foreach (string val in valueList)
            {
                // Each token is checked against the localized name from the resource module. When
                // no string is loaded, it is checked against the English default, so text produced
                // by TrendlineTypeConvertTo round-trips.
                if (val == GetDisplayName(0x67D4, "None"))
                {
                    enumsList.Add(TrendlineTypeEnum.None);
                }
                if (val == GetDisplayName(0x67D5, "Exponential"))
                {
                    enumsList.Add(TrendlineTypeEnum.Exponential);
                }
                if (val == GetDisplayName(0x67D6, "Linear"))
                {
                    enumsList.Add(TrendlineTypeEnum.Linear);
                }
                if (val == GetDisplayName(0x67D7, "Logarithmic"))
                {
                    enumsList.Add(TrendlineTypeEnum.Logarithmic);
                }
                if (val == GetDisplayName(0x67D8, "Polynomial"))
                {
                    enumsList.Add(TrendlineTypeEnum.Polynomial);
                }
                if (val == GetDisplayName(0x67D9, "Power"))
                {
                    enumsList.Add(TrendlineTypeEnum.Power);
                }
            }

            // An empty string, input where no token matches, or any "None" token among others all
            // collapse to None.
            if (enumsList.Count == 0 || enumsList.Contains(TrendlineTypeEnum.None))
            {
                return TrendlineTypeEnum.None;
            }

            // OR-ing the matched values merges several chosen trendline kinds into one flags
            // value. A duplicate token leaves the result unchanged.
            TrendlineTypeEnum retValue = enumsList[0];
            for (int i = 1; i < enumsList.Count; i++)
            {
                retValue = retValue | enumsList[i];
            }

            return retValue;
        }

        // This method convert the Trendline flag enums into its string representation.
        public static string TrendlineTypeConvertTo(Object value)
        {
            // The unboxing cast throws InvalidCastException unless value is a boxed
            // TrendlineTypeEnum.
            TrendlineTypeEnum trendlineType = (TrendlineTypeEnum)value;
            List<string> strValues = new List<string>();

            // None is written as its own name rather than as an empty string, so ConvertFrom reads
            // it back as None.
            if (trendlineType == TrendlineTypeEnum.None)
            {
                strValues.Add(GetDisplayName(0x67D4, "None"));
            }
            else
            {
                // Flags are tested in a fixed order, so the output order does not depend on how
                // the value was built. For example, Power | Linear becomes "Linear;Power".
                if ((trendlineType & TrendlineTypeEnum.Exponential) == TrendlineTypeEnum.Exponential)
                {
                    strValues.Add(GetDisplayName(0x67D5, "Exponential"));
                }
                if ((trendlineType & TrendlineTypeEnum.Linear) == TrendlineTypeEnum.Linear)
                {
                    strValues.Add(GetDisplayName(0x67D6, "Linear"));
                }
                if ((trendlineType & TrendlineTypeEnum.Logarithmic) == TrendlineTypeEnum.Logarithmic)
                {
                    strValues.Add(GetDisplayName(0x67D7, "Logarithmic"));
                }
                if ((trendlineType & TrendlineTypeEnum.Polynomial) == TrendlineTypeEnum.Polynomial)
                {
                    strValues.Add(GetDisplayName(0x67D8, "Polynomial"));
                }
                if ((trendlineType & TrendlineTypeEnum.Power) == TrendlineTypeEnum.Power)
                {
                    strValues.Add(GetDisplayName(0x67D9, "Power"));
                }
            }

            // Joined with ';' and no spaces, the separator that TrendlineTypeConvertFrom splits
            // on.
            return string.Join(";", strValues);
        }

        public static double ConvertToDouble(Object value)
        {
            // InvariantCulture makes "1.5" parse the same under every user locale. A null value
            // converts to 0 rather than throwing.
            return Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture);
        }

        public static long ConvertToLong(Object value)
        {
            return Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture);
        }

        public static int ConvertToInt(Object value)
        {
            return Convert.ToInt32(value, System.Globalization.CultureInfo.InvariantCulture);
        }

        public static bool ConvertToBool(Object value)
        {
            return Convert.ToBoolean(value, System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Two nulls count as equal, and null never equals a non-null string. Otherwise the
        /// comparison is ordinal and ignores case, so "Linear" equals "LINEAR".
        /// </summary>
        public static bool CompareString(string value1, string value2)
        {
            if (value1 == null && value2 == null) return true;
            if (value1 == null && value2 != null) return false;
            if (value1 != null && value2 == null) return false;

            return string.Equals(value1, value2, StringComparison.OrdinalIgnoreCase);
        }

        public static string FormatDouble(double value, uint decimalPlace)
        {
            // Precision is capped at 6 decimals: a request for 10 formats with 6.
            uint nDecimalPlace = 6;
            if (decimalPlace < 6)
            {
                nDecimalPlace = decimalPlace;
            }

            string formatString = "N" + nDecimalPlace.ToString();

            // Switches to scientific notation when the value rounds to zero at the chosen
            // precision. Example: 0.0000001 with 3 places rounds to 0, so it uses "E3" and gives
            // "1.000E-007". An exact 0 also takes this branch.
            if (Math.Round(value, (int)nDecimalPlace) == 0)
            {
                // this would mean number is too small. So switch to exp notation
                formatString = "E" + nDecimalPlace.ToString();
            }

            // No culture is passed here, unlike the Convert helpers, so group and decimal
            // separators follow the current culture. Example: 1234.5678 with 2 places gives
            // "1,234.57" under en-US.
            return value.ToString(formatString);
        }

        public static void CopyChartToClipboard(Chart chart)
        {
            using (MemoryStream memoryStream = new MemoryStream())
            {
                // The chart is rendered as a BMP into memory, and a Bitmap is then decoded from
                // that stream.
                chart.SaveImage(memoryStream, ChartImageFormat.Bmp);
                
                // The image is handed to the clipboard inside the using block, while the stream it
                // was decoded from is still open.
                Clipboard.SetImage(new Bitmap(memoryStream));
            }
        }

        public static void ResetChart(Chart chart)
        {
            // A null chart or one without chart areas is ignored. Only the first chart area is
            // reset.
            if (chart == null || chart.ChartAreas.Count == 0)
            {
                return;
            }
            var chartArea = chart.ChartAreas[0];
            Axis xAxis = chartArea.AxisX;
            Axis yAxis = chartArea.AxisY;
                    
            // The loop runs for as long as the axis still reports a zoom, so stacked zoom steps
            // are all undone and the axis returns to its full range.
            while (xAxis.ScaleView.IsZoomed)
            {
                xAxis.ScaleView.ZoomReset();
            }

            while (yAxis.ScaleView.IsZoomed)
            {
                yAxis.ScaleView.ZoomReset();
            }
        }

        // This method remove any trailing carriage return from std::string.
        public static string RemoveCarriageReturnFromTitle(string src)
        {
            string trimmedSrc = src;
            // Splitting on CR and LF and dropping empty pieces returns the first non-empty line.
            // "\r\nTitle\r\nMore" yields "Title". A string made only of line breaks is returned
            // unchanged, and a null src throws in Split.
            var stringArray = src.Split(new string[] { "\r", "\n" }, StringSplitOptions.RemoveEmptyEntries);
            if (stringArray.Count() >= 1)
            {
                trimmedSrc = stringArray[0];
            }

            return trimmedSrc;
        }
    }

    /// <summary>
    /// This class is required temporarily until we remove spitter controls
    /// from Chart legend panel.  The following events is required to
    /// make the split nice without moving the control around.
    /// </summary>
    public class MySplitContainer : SplitContainer
    {
        /// <summary>
        /// Runs the normal splitter message handling first, then overrides whatever cursor it set.
        /// </summary>
        protected override void WndProc(ref Message msg)
        {
            base.WndProc(ref msg);

            // Compared by reference with the shared Cursors instances. The splitter cursors become
            // standard two-way resize arrows: HSplit becomes SizeNS and VSplit becomes SizeWE.
            if (Cursor.Current == Cursors.HSplit)
            {
                Cursor.Current = Cursors.SizeNS;
            }
            else if (Cursor.Current == Cursors.VSplit)
            {
                Cursor.Current = Cursors.SizeWE;
            }
        }
    }
}
