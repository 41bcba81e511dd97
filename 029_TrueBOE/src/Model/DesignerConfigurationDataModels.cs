/*
 * Plain data classes that Json.NET maps to and from chart display settings: toggles for data and
 * statistics, legend, title, trendline options, axis gridlines and value range, a current-value
 * marker, named statistics points and input/output value sets. Each property is bound to a
 * camelCase JSON key through JsonProperty, and the key does not always match the C# name.
 * Serialize.ToJson turns a Sensitivity into JSON with the shared Converter.Settings. Those
 * settings ignore Json.NET metadata properties such as "$id", leave date-like strings as plain
 * strings when reading, and use an ISO date converter that treats dates without an offset as UTC.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using System;
using System.Collections.Generic;
using System.Globalization;

namespace TrueBOE.Model
{
    public class ShowDataAndStatistics
    {
        [JsonProperty("showFindingData")]
        public bool ShowFindingData { get; set; }

        [JsonProperty("showFindingRange")]
        public bool ShowFindingRange { get; set; }

        [JsonProperty("showFindingMean")]
        public bool ShowFindingMean { get; set; }

        [JsonProperty("showFindingMedian")]
        public bool ShowFindingMedian { get; set; }

        [JsonProperty("showInputCurrentValue")]
        public bool ShowInputCurrentValue { get; set; }

        [JsonProperty("showInputUncertainty")]
        public bool ShowInputUncertainty { get; set; }
    }

    public class Legend
    {
        [JsonProperty("show")]
        public bool Show { get; set; }
    }

    public class Title
    {
        [JsonProperty("fontSize")]
        public long FontSize { get; set; }

        [JsonProperty("name")]
        public string Name { get; set; }
    }

    public class Trendline
    {
        [JsonProperty("displayUncertainty")]
        public bool DisplayUncertainty { get; set; }

        [JsonProperty("showRSquare")]
        public bool ShowRSquare { get; set; }

        [JsonProperty("showTrendlineEquation")]
        public bool ShowTrendlineEquation { get; set; }

        [JsonProperty("displayCurrentValue")]
        public bool DisplayCurrentValue { get; set; }

        [JsonProperty("types")]
        public List<string> Types { get; set; }
    }
    public class Axis
    {
        [JsonProperty("gridlines")]
        public Gridlines Gridlines { get; set; }

        /// <summary>
        /// The type is named XAxisValue, but Axis uses it for whichever axis holds it.
        /// </summary>
        [JsonProperty("value")]
        public XAxisValue Value { get; set; }
    }

    public class Gridlines
    {
        [JsonProperty("auto")]
        public bool Auto { get; set; }

        [JsonProperty("interval")]
        public long Interval { get; set; }
    }

    public class XAxisValue
    {
        [JsonProperty("auto")]
        public bool Auto { get; set; }

        /// <summary>
        /// Max and Min are kept as text exactly as they appear in the JSON; nothing here parses
        /// them as numbers.
        /// </summary>
        [JsonProperty("max")]
        public string Max { get; set; }

        [JsonProperty("min")]
        public string Min { get; set; }

    }
    public class CurrentValue
    {
        /// <summary>
        /// The JSON key "value" fills XAxisValue while "yValue" fills YAxisValue, so the two
        /// coordinates use differently shaped key names.
        /// </summary>
        [JsonProperty("value")]
        public double XAxisValue { get; set; }

        [JsonProperty("yValue")]
        public double YAxisValue { get; set; }
        [JsonProperty("markerSize")]
        public long MarkerSize { get; set; }

        /// <summary>
        /// Json.NET runs this constructor first and then overwrites only the keys present in the
        /// JSON, so a missing markerSize stays 7 and missing coordinates stay 0.
        /// </summary>
        public CurrentValue()
        {
            XAxisValue = 0;
            YAxisValue = 0;
            MarkerSize = 7;
        }
    }

    public class StatisticsPoint
    {
        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("xValue")]
        public double XValue { get; set; }

        [JsonProperty("yValue")]
        public double YValue { get; set; }
    }

    public class ValueElement
    {
        [JsonProperty("input")]
        public double Input { get; set; }

        /// <summary>
        /// Key "output" fills XValues and "output2" fills YValues; either list is null if its key
        /// is absent, since no constructor creates them.
        /// </summary>
        [JsonProperty("output")]
        public List<double> XValues { get; set; }

        [JsonProperty("output2")]
        public List<double> YValues { get; set; }
    }

    public static class Serialize
    {
        /// <summary>
        /// An extension method, so callers write sensitivity.ToJson().
        /// </summary>
        public static string ToJson(this Sensitivity self)
            => JsonConvert.SerializeObject(self, Converter.Settings);
    }

    internal static class Converter
    {
        /// <summary>
        /// One static settings object is shared by every ToJson call; changes to it would affect
        /// all of them.
        /// </summary>
        public static readonly JsonSerializerSettings Settings = new JsonSerializerSettings
        {
            MetadataPropertyHandling = MetadataPropertyHandling.Ignore,
            DateParseHandling = DateParseHandling.None,
            Converters =
            {
                new IsoDateTimeConverter { DateTimeStyles = DateTimeStyles.AssumeUniversal }
            },
        };
    }
}
