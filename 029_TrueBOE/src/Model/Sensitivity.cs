/*
 * Models one sensitivity study read from JSON: an input item on the X axis, one or more output
 * items on the Y axis, the sample points in Values, and the chart settings. Calculate runs once
 * per Y series. It fits a trendline to the points, turns the chosen fit into equation text, and
 * evaluates that text at CurrentValue.XAxisValue. The result is written into CurrentValue and the
 * "Input Current Value" statistics point. The chart XML is then built from the shared template by
 * UpdateXML and rendered by the chart control, and a SensitivityResult is stored under the X and Y
 * item names. GetFindingDataTable turns finding JSON into a typed DataTable, which UpdateXML uses
 * to decide whether historical statistics can be shown. ChartConfiguration is serialized into the
 * chart XML, so flags set on it during Calculate shape the rendered chart.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using Trendline;
using static Trendline.Globals;
using static TrueBOE.CommonUtilities;
using VelvoMex;
using System.Security;

namespace TrueBOE.Model
{
    /// <summary>
    /// JSON names beginning with "output" map to the X axis properties, and names beginning with
    /// "output2" map to the Y axis properties.
    /// </summary>
    public class Sensitivity
    {
        [JsonProperty("inputCostObjectName")]
        public string InputCostObjectName { get; set; }

        [JsonProperty("inputName")]
        public string InputName { get; set; }

        [JsonProperty("inputDescription")]
        public string InputDescription { get; set; }

        [JsonProperty("inputNotes")]
        public string InputNotes { get; set; }

        [JsonProperty("outputCostObjectPath")]
        public string XAxisCostObjectPath { get; set; }

        [JsonProperty("outputCostObjectName")]
        public string XAxisCostObjectName { get; set; }

        [JsonProperty("outputShortName")]
        public string XAxisItemShortName { get; set; }

        [JsonProperty("outputShortNames")]
        public string XAxisItemShortNames { get; set; }

        [JsonProperty("outputName")]
        public string XAxisItemName { get; set; }

        [JsonProperty("outputNames")]
        public string XAxisItemNames { get; set; }

        [JsonProperty("output2CostObjectPath")]
        public string YAxisCostObjectPath { get; set; }

        [JsonProperty("output2CostObjectName")]
        public string YAxisCostObjectName { get; set; }

        [JsonProperty("output2ShortName")]
        public string YAxisItemShortName { get; set; }

        [JsonProperty("output2ShortNames")]
        public string YAxisItemShortNames { get; set; }

        [JsonProperty("output2Name")]
        public string YAxisItemName { get; set; }

        [JsonProperty("output2Names")]
        public string YAxisItemNames { get; set; }

        [JsonProperty("highValue")]
        public double HighValue { get; set; }

        [JsonProperty("lowValue")]
        public double LowValue { get; set; }

        /// <summary>
        /// Supplies the X value that each fitted equation is evaluated at, and receives the
        /// computed Y value from Calculate.
        /// </summary>
        [JsonProperty("currentValue")]
        public Model.CurrentValue CurrentValue { get; set; }

        [JsonProperty("defaultValue")]
        public double DefaultValue { get; set; }

        [JsonProperty("iterations")]
        public long Iterations { get; set; }

        [JsonProperty("values")]
        public List<ValueElement> Values { get; set; }

        [JsonProperty("imageFileName")]
        public string ImageFileName { get; set; }

        [JsonProperty("findingContentId")]
        public string findingContentId { get; set; }

        [JsonProperty("statisticsPoints")]
        public List<StatisticsPoint> StatisticsPoints { get; set; }

        [JsonProperty("chartConfiguration")]
        public ChartConfiguration ChartConfiguration { get; set; }

        /// <summary>
        /// Get-only: it is created once in the constructor and then cleared and refilled by each
        /// Calculate run. The key is the X item name plus the Y item name as listed, taken before
        /// any resource prefix is stripped. For example, "R1:Labor" stays whole in the key even
        /// though the chart shows "Labor".
        /// </summary>
        public Dictionary<Tuple<string, string>, SensitivityResult> XItemYItemToBytesDict { get; }
        /// <summary>
        /// Gives every string an empty value and every list and nested object an instance, so the
        /// Length and Count checks in Calculate work on a default-built object.
        /// </summary>
        public Sensitivity()
        {
            InputCostObjectName = string.Empty;
            InputName = string.Empty;
            InputDescription = string.Empty;
            InputNotes = string.Empty;
            XAxisCostObjectPath = string.Empty;
            XAxisCostObjectName = string.Empty;
            XAxisItemShortName = string.Empty;
            XAxisItemShortNames = string.Empty;
            XAxisItemName = string.Empty;
            XAxisItemNames = string.Empty;
            YAxisCostObjectPath = string.Empty;
            YAxisCostObjectName = string.Empty;
            YAxisItemShortName = string.Empty;
            YAxisItemShortNames = string.Empty;
            YAxisItemName = string.Empty;
            YAxisItemNames = string.Empty;
            HighValue = 0;
            LowValue = 0;
            CurrentValue = new Model.CurrentValue();
            DefaultValue = 0;
            Iterations = 0;
            Values = new List<ValueElement>();
            ImageFileName = string.Empty;
            findingContentId = string.Empty;
            ChartConfiguration = new Model.ChartConfiguration();
            StatisticsPoints = new List<StatisticsPoint>();
            XItemYItemToBytesDict = new Dictionary<Tuple<string, string>, SensitivityResult>();
        }

        public void Calculate(string findingData, Options options, PRICEChartControl priceChartControl)
        {
            // If there are multiple input names defined for x axis, throw an exception
            if (XAxisItemNames.Length > 0)
            {
                throw new Exception(NameDefinition.ErrorCantHaveMulitpleItemsInXAxis);
            }

            // If there is not sensitivity points defined, return
            if (Values.Count == 0)
            {
                return;
            }

            // Clearing comes after both early exits, so a call that throws or returns at those
            // checks leaves the previous results in place. Clearing is also needed because Add at
            // the end of the loop throws on a key that already exists.
            XItemYItemToBytesDict.Clear();

            // Get Y axis items list
            List<string> yAxisItemList = new List<string>();
            if (YAxisItemNames.Length > 0)
            {
                // Empty entries are dropped, so "A;;B;" gives ["A", "B"]. The list is indexed by
                // series number below, so it needs at least as many names as there are Y series.
                yAxisItemList = YAxisItemNames.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries).ToList();
            }
            else
            {
                yAxisItemList.Add(YAxisItemName);
            }

            // Get X axis values and Y axis values for sensitivity points
            List<double> xAxisValues = new List<double>();
            List<double> yAxisValues = new List<double>();
            foreach (ValueElement value in Values)
            {
                // Only the first X value of each point is used as its X coordinate.
                xAxisValues.Add(value.XValues[0]);
            }
            // The number of Y series comes from the first point alone. Every point needs at least
            // that many Y values, or YValues[i] throws.
            int yAxisItemCount = Values[0].YValues.Count;
            for (int i = 0; i < yAxisItemCount; i++)
            {
                // One list is reused for every series, so it is emptied and refilled before each
                // fit and chart.
                yAxisValues.Clear();
                foreach (ValueElement value in Values)
                {
                    yAxisValues.Add(value.YValues[i]);
                }
                var result = new SensitivityResult();
                string yAxisName = yAxisItemList[i];

                // Parse the Y axis name if the chart type is resource
                if (YAxisItemShortName == NameDefinition.ShortNameResourceCosts ||
                    YAxisItemShortName == NameDefinition.ShortNameResourceLaborRequirements)
                {
                    string[] separator = { ":" };
                    // For resource charts the name must split on ':' into exactly two non-empty
                    // parts. For example, "R12:Labor" becomes "Labor", while "a:b:c" or "Labor"
                    // alone throws.
                    string[] yAxisNameParts = yAxisName.Split(separator, StringSplitOptions.RemoveEmptyEntries);
                    if (yAxisNameParts.Count() != 2)
                    {
                        throw new Exception(NameDefinition.ErrorInvalidYAxisItem + yAxisName);
                    }
                    yAxisName = yAxisNameParts[1];
                }

                // Create trendline equation model based on sensitivity points
                var tlc = TrendlineEngine.CalculateTrendline(xAxisValues, yAxisValues, Global.TrendlineEquationDecimals);

                // When no trendline is produced, LiteralEquation stays empty. HasValidEquation
                // then returns false, the Y value becomes 0, and CreateExpectedYValues returns
                // early.
                if (tlc != null)
                {
                    // Update the trendline type name
                    string trendlineTypeName = options.EquationType;
                    // Any other option value is used directly as a TrendLineType member name.
                    // Enum.Parse throws if it names no member, and an empty name skips the
                    // equation entirely.
                    if (options.EquationType == Global.EquationType.BestR2)
                    {
                        // Get the trendline name with best R2
                        trendlineTypeName = tlc.GetBestShownR2TrendlineTypeName(null);
                    }

                    // Get the equation for the given trendline type
                    if (trendlineTypeName != string.Empty)
                    {
                        TrendLineType lineType = (TrendLineType)Enum.Parse(typeof(TrendLineType), trendlineTypeName);
                        tlc.TrendLineType = lineType;

                        string literalEquation = tlc.EquationForm;
                        List<double> coefficientList = tlc.Coefficients;
                        // Each placeholder {coef0}, {coef1}, and so on is replaced by the absolute
                        // value of the matching coefficient. A coefficient of -2.5 is therefore
                        // written as 2.5, and any sign has to come from the equation form text
                        // itself.
                        for (int j = 0; j < coefficientList.Count; j++)
                        {
                            string coefficientStr = "{coef" + j + "}";
                            literalEquation = literalEquation.Replace(coefficientStr, FormatDouble(Math.Abs(coefficientList[j]), Global.TrendlineEquationDecimals, false));
                        }
                        result.LiteralEquation = literalEquation;
                        // Equation is built from the literal form using the X item name and the
                        // stripped Y name, not the raw list entry.
                        result.Equation = CommonUtilities.ConvertEquationForm(literalEquation, XAxisItemName, yAxisName);
                    }
                }

                // Calculate y axis value using x axis value
                result.XValue = CurrentValue.XAxisValue;
                // SolveForYValue returns a nullable value, and .Value is read directly here, so
                // this branch depends on the solver returning a value.
                if (result.HasValidEquation())
                {
                    result.CalculatedYValue = tlc.SolveForYValue(result.XValue).Value;
                }
                else
                {
                    result.CalculatedYValue = 0;
                }

                // Update the current value and its statistics point with the calculated y axis value
                CurrentValue.YAxisValue = result.CalculatedYValue;
                // A statistics point named exactly "Input Current Value" must exist, or the run
                // throws after CurrentValue has already changed. Every series overwrites the same
                // point, so after the loop it holds the last series' Y value.
                var curentValueStat = StatisticsPoints.FirstOrDefault(x=>x.Name== "Input Current Value");
                if(curentValueStat == null)
                    throw new Exception("Can not find the input current value!");

                curentValueStat.YValue = result.CalculatedYValue;

                // Create chart based on x axis value
                var chartTuple = CreateChart(yAxisName, xAxisValues, yAxisValues, findingData, options, priceChartControl);
                // The statistics point above is updated before the chart is built, because
                // UpdateXML writes StatisticsPoints into the XML.
                result.Bytes = chartTuple.Item1;
                result.HistoricalData = chartTuple.Item2;
                // Must run after HistoricalData is assigned, because it reads the rows that came
                // back from the chart control.
                this.CreateExpectedYValues(tlc, result);
                // Set the result for x axis item and y axis item key tuple
                var xItemYItemTuplekey = new Tuple<string, string>(XAxisItemName, yAxisItemList[i]);
                // Add throws ArgumentException on a duplicate key, for example when the same Y
                // name is listed twice in YAxisItemNames.
                this.XItemYItemToBytesDict.Add(xItemYItemTuplekey, result);
            }
        }

        private void CreateExpectedYValues(TrendLineClass tlc, SensitivityResult sensitivityResult)
        {
            if (tlc == null ||
                sensitivityResult == null ||
                sensitivityResult.HistoricalData == null)
            {
                return;
            }
            if (!sensitivityResult.HasValidEquation() ||
                sensitivityResult.HistoricalData.Columns.Count != 3)
            {
                return;
            }

            var xColumnName = sensitivityResult.HistoricalData.Columns[1].ColumnName;
            sensitivityResult.ExpectedYValue = new List<double>();
            foreach (DataRow dataRow in sensitivityResult.HistoricalData.Rows)
            {
                var xAxisValue = Convert.ToDouble(dataRow[1]);
                sensitivityResult.ExpectedYValue.Add(Convert.ToDouble(tlc.SolveForYValue(xAxisValue)));
            }
        }

        /// <summary>
        /// Renders the chart from the XML first and then reads the historical data JSON from the
        /// same control, returning both together.
        /// </summary>
        private Tuple<byte[],DataTable> CreateChart(string yAxisName, List<double> xAxisValues, List<double> yAxisValues, string findingData, Options options, PRICEChartControl priceChartControl)
        {
            string xmlStr = UpdateXML(yAxisName, xAxisValues, yAxisValues, findingData, options);
            var bytes = priceChartControl.GetImageBytes(xmlStr);
            var historicalData = JsonConvert.DeserializeObject<System.Data.DataTable>(priceChartControl.GetHistoricalData());
            return new Tuple<byte[], DataTable> (bytes, historicalData);
        }

        /// <summary>
        /// Fills the ~!~ placeholders in the chart XML template. Text values go through
        /// SecurityElement.Escape, so characters such as &lt;, &amp; and quotes become entities.
        /// Numbers use the "R" format with the invariant culture, so 1234.5 is written as "1234.5"
        /// whatever the machine's culture.
        /// </summary>
        private string UpdateXML(string yAxisName, List<double> xAxisValues, List<double> yAxisValues, string findingData, Options options)
        {
            // Replace XAxisTitle and YAxisTitle with the provided name
            string xmlStr = Global.ChartXMLTemplateString.Replace("~!~XAXISTITLE~!~", SecurityElement.Escape(XAxisItemName));
            xmlStr = xmlStr.Replace("~!~YAXISTITLE~!~", SecurityElement.Escape(yAxisName));
            xmlStr = xmlStr.Replace("~!~INPUTNAME~!~", SecurityElement.Escape(XAxisItemName));

            // Prepare data point xml string for the sensitivity points
            string dataPointsStr = string.Empty;
            for (int index = 0; index < xAxisValues.Count; index++)
            {
                var xAxisValue = xAxisValues[index].ToString("R", CultureInfo.InvariantCulture);
                var yAxisValue = yAxisValues[index].ToString("R", CultureInfo.InvariantCulture);
                // Each point is written as its X value, its Y value and an AxisLable attribute
                // that repeats the X text.
                var dataPointStr = @"<DataPoint XValue=""" + xAxisValue + @""" YValue=""" + yAxisValue + @""" AxisLable=""" + xAxisValue + @"""/>";
                dataPointsStr += dataPointStr;
            }

            // These flags are set on this object's own ChartConfiguration, so they stay after the
            // call. They must be set before the configuration is serialized further down.
            var showDataAndStatistics = this.ChartConfiguration.ShowDataAndStatistics;
            showDataAndStatistics.ShowFindingData = options.ShowHistoricalData;
            showDataAndStatistics.ShowFindingRange = false;
            showDataAndStatistics.ShowFindingMean = false;
            showDataAndStatistics.ShowFindingMedian = false;
            if (options.ShowHistoricalData)
            {
                // The finding JSON is parsed only when historical data is shown. Statistics are
                // enabled only if the parsed table has columns named exactly as the X item and the
                // stripped Y name.
                var findingDataTable = GetFindingDataTable(findingData);
                if (findingDataTable.Columns.Contains(XAxisItemName) &&
                    findingDataTable.Columns.Contains(yAxisName))
                {
                    showDataAndStatistics.ShowFindingRange = options.ShowHistoricalDataStatistics;
                    showDataAndStatistics.ShowFindingMean = options.ShowHistoricalDataStatistics;
                    showDataAndStatistics.ShowFindingMedian = options.ShowHistoricalDataStatistics;
                }
            }

            if (options.ShowCEREquation)
            {
                xmlStr = xmlStr.Replace("~!~SUBCHARTTYPE~!~", "Scatter Line with Markers");
                xmlStr = xmlStr.Replace("~!~CURRENTVALUE_HIDEOTHERPOINTS~!~", "False");
            }
            else
            {
                xmlStr = xmlStr.Replace("~!~SUBCHARTTYPE~!~", "Scatter");
                xmlStr = xmlStr.Replace("~!~CURRENTVALUE_HIDEOTHERPOINTS~!~", "True");
            }

            // Replace the trendline type
            string trendlineTypeName = options.EquationType;
            // BestR2 is not a TrendLineType name, so the template receives "Unknown" in that case.
            if (trendlineTypeName == Global.EquationType.BestR2)
            {
                trendlineTypeName = "Unknown";
            }

            xmlStr = xmlStr.Replace("~!~DATAPOINTS~!~", dataPointsStr);
            xmlStr = xmlStr.Replace("~!~TRENDLINETYPE~!~", trendlineTypeName);
            // findingData is escaped as one block here; GetFindingDataTable reverses this kind of
            // escaping before parsing.
            xmlStr = xmlStr.Replace("~!~FINDINGDATA~!~", SecurityElement.Escape(findingData));
            xmlStr = xmlStr.Replace("~!~CHARTCONFIGURATION~!~", JsonConvert.SerializeObject(this.ChartConfiguration)); 

            string pointsStr = string.Empty;
            // Points are joined by newlines, with none before the first one. An empty list
            // replaces the placeholder with an empty string.
            if (StatisticsPoints.Count > 0)
            {
                foreach (var statisticsPoint in StatisticsPoints)
                {
                    if (pointsStr.Length > 0)
                    {
                        pointsStr += Environment.NewLine;
                    }
                    pointsStr += @"<StatisticsPoint Name =""" + SecurityElement.Escape(statisticsPoint.Name) + @""" XValue="""  + statisticsPoint.XValue.ToString("R", CultureInfo.InvariantCulture) + @""" YValue=""" + statisticsPoint.YValue.ToString("R", CultureInfo.InvariantCulture) + @"""/>";
                }
            }
            xmlStr = xmlStr.Replace("~!~STATISTICSPOINTS~!~", pointsStr);
            xmlStr = xmlStr.Replace("~!~CURRENTVALUE_MARKERSIZE~!~", this.CurrentValue.MarkerSize.ToString(CultureInfo.InvariantCulture));

            return xmlStr;
        }

        /// <summary>
        /// Undoes XML entity escaping so that finding text which arrives escaped can be parsed as
        /// JSON.
        /// </summary>
        private string UnescapeXMLInvalidCharacters(string src)
        {
            // "&amp;" is replaced last so that text like "&amp;lt;" becomes "&lt;" rather than
            // "<".
            return src.Replace("&lt;", "<").Replace("&gt;", ">").Replace("&apos;", "'").Replace("&quot;", "\"").Replace("&#xA;", "\n").Replace("&amp;", "&");
        }

        /// <summary>
        /// Expects the shape {"dataGrid": {"types": {column: type}, "data": [{column: value}]}}.
        /// Empty or null input gives a table with no columns, so column checks in UpdateXML fail
        /// and no statistics are shown.
        /// </summary>
        private DataTable GetFindingDataTable(string findingDataJsonStr)
        {
            DataTable dataTable = new DataTable();
            if(string.IsNullOrEmpty(findingDataJsonStr))
            {
                return dataTable;
            }
            var clearJsonStr = UnescapeXMLInvalidCharacters(findingDataJsonStr);
            JObject findingDataObj = JObject.Parse(clearJsonStr);
            if (findingDataObj == null)
            {
                return dataTable;
            }
            JObject typesJsonObj = (JObject)findingDataObj["dataGrid"]["types"];

            //Add the columns based on the types information
            IList<string> typesPropertyNames = typesJsonObj.Properties().Select(p => p.Name).ToList();
            foreach (string typeName in typesPropertyNames)
            {
                string type = typesJsonObj[typeName].ToString();
                // Type names are matched without regard to case, so "Double" and "DOUBLE" both
                // give a double column. Any unrecognized type becomes a string column.
                if (string.Compare("double", type, true) == 0)
                {
                    dataTable.Columns.Add(typeName, typeof(double));
                }
                else if (string.Compare("long", type, true) == 0)
                {
                    dataTable.Columns.Add(typeName, typeof(long));
                }
                else if (string.Compare("date", type, true) == 0)
                {
                    dataTable.Columns.Add(typeName, typeof(DateTime));
                }
                else if (string.Compare("bool", type, true) == 0)
                {
                    dataTable.Columns.Add(typeName, typeof(bool));
                }
                else
                {
                    dataTable.Columns.Add(typeName);
                }
            }

            //Add the data based on the data
            var  findingContentDataArray = (JArray)findingDataObj["dataGrid"]["data"];
            foreach ( var findingContentRow in findingContentDataArray)
            {
                DataRow dataRow = dataTable.NewRow();
                foreach(var typeName in typesPropertyNames)
                {
                    // A missing cell or a JSON null is skipped, so that column stays DBNull in the
                    // row.
                    var dataItem = findingContentRow[typeName];
                    if(dataItem == null || dataItem.Type == JTokenType.Null)
                    {
                        continue;
                    }

                    if ( dataTable.Columns[typeName].DataType == typeof(double))
                    {
                        dataRow[typeName] = dataItem.ToObject<double>();
                    }
                    else if(dataTable.Columns[typeName].DataType == typeof(long))
                    {
                        dataRow[typeName] = dataItem.ToObject<long>();
                    }
                    else if (dataTable.Columns[typeName].DataType == typeof(DateTime))
                    {
                        dataRow[typeName] = dataItem.ToObject<DateTime>();
                    }
                    else if (dataTable.Columns[typeName].DataType == typeof(bool))
                    {
                        dataRow[typeName] = dataItem.ToObject<bool>();
                    }
                    else
                    {
                        dataRow[typeName] = dataItem.ToObject<string>();
                    }
                }

                dataTable.Rows.Add(dataRow);
            }

            return dataTable;
        }

        /// <summary>
        /// Deserializes with the shared Converter.Settings rather than the default Newtonsoft
        /// settings.
        /// </summary>
        public static Sensitivity FromJson(string json) => JsonConvert.DeserializeObject<Sensitivity>(json, Converter.Settings);
    }

    /// <summary>
    /// Holds the outcome for one Y series: the equation text in two forms, the evaluation point and
    /// its Y value, the rendered chart bytes, and the historical rows with their expected Y values.
    /// </summary>
    public class SensitivityResult
    {
        public string LiteralEquation { get; set; }
        public string Equation { get; set; }
        public double XValue { get; set; }
        public double CalculatedYValue { get; set; }
        public byte[] Bytes { get; set; }
        public DataTable HistoricalData { get; set; }
        public List<double> ExpectedYValue { get; set; }

        public bool HasValidEquation()
        {
            // Calling ToString on a string returns the same string, so this is simply a
            // null-or-empty test on LiteralEquation.
            if (LiteralEquation == null || string.IsNullOrEmpty(LiteralEquation.ToString()))
            {
                return false;
            }
            return true;
        }

        public SensitivityResult()
        {
            LiteralEquation = string.Empty;
            Equation = string.Empty;
            XValue = 0;
            CalculatedYValue = 0;
            Bytes = null;
            HistoricalData = null;
            ExpectedYValue = null;
        }
    }

    /// <summary>
    /// Maps the chart settings JSON and is serialized back into the chart XML by UpdateXML.
    /// </summary>
    public class ChartConfiguration
    {
        [JsonProperty("chartAppearance")]
        public ChartAppearance ChartAppearance { get; set; }

        [JsonProperty("showDataAndStatistics")]
        public ShowDataAndStatistics ShowDataAndStatistics { get; set; }

        [JsonProperty("legend")]
        public Legend Legend { get; set; }

        [JsonProperty("title")]
        public Title Title { get; set; }

        [JsonProperty("trendline")]
        public Trendline Trendline { get; set; }

        [JsonProperty("xAxis")]
        public Axis XAxis { get; set; }

        [JsonProperty("yAxis")]
        public Axis YAxis { get; set; }

        /// <summary>
        /// If any finding statistic or input uncertainty is shown, both axes are fixed to the given
        /// bounds as invariant strings, so 0.5 becomes "0.5". Otherwise both axes go back to
        /// automatic scaling with empty bounds. XAxis, YAxis and their Value objects must not be
        /// null.
        /// </summary>
        public void ShowStatisticsChanged(double xMin, double xMax, double yMin, double yMax)
        {
            if (this.ShowDataAndStatistics.ShowFindingRange ||
                this.ShowDataAndStatistics.ShowFindingMean ||
                this.ShowDataAndStatistics.ShowFindingMedian ||
                this.ShowDataAndStatistics.ShowInputUncertainty)
            {
                this.XAxis.Value.Auto = false;
                this.XAxis.Value.Min = Convert.ToString(xMin, CultureInfo.InvariantCulture);
                this.XAxis.Value.Max = Convert.ToString(xMax, CultureInfo.InvariantCulture);

                this.YAxis.Value.Auto = false;
                this.YAxis.Value.Min = Convert.ToString(yMin, CultureInfo.InvariantCulture);
                this.YAxis.Value.Max = Convert.ToString(yMax, CultureInfo.InvariantCulture);
            }
            else
            {
                this.XAxis.Value.Auto = true;
                this.XAxis.Value.Max = "";
                this.XAxis.Value.Min = "";

                this.YAxis.Value.Auto = true;
                this.YAxis.Value.Max = "";
                this.YAxis.Value.Min = "";
            }
        }
    }

    public class ChartAppearance
    {
        [JsonProperty("colorPalette")]
        public string ColorPalette { get; set; }
    }
}
