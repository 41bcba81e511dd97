/*
 * Describes a chart configuration as classes mapped to JSON for Newtonsoft.Json.
 * CChartRoot.FromJson parses a string into the object tree, and the ToJson extension writes it
 * back, both with the shared Converter.Settings. Each JsonProperty attribute binds a C# property
 * to its camelCase JSON name, and the X and Y axes share the Axis type.
 */
using System;
using System.Collections.Generic;

using System.Globalization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

//    var welcome = CChartRoot.FromJson(jsonString);

namespace VelvoMex.Model
{
	public class CChartRoot
	{
		[JsonProperty("chartConfiguration")]
		public ChartConfiguration ChartConfiguration { get; set; }

		/// <summary>
		/// Returns what DeserializeObject yields. Sections missing from the JSON leave their
		/// properties null, and plain bools and numbers keep their defaults.
		/// </summary>
		public static CChartRoot FromJson( string json)
		{
			return JsonConvert.DeserializeObject<CChartRoot>( json, Converter.Settings);
		}
	}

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
	}

	public class ChartAppearance
	{
		[JsonProperty("colorPalette")]
		public string ColorPalette { get; set; }
	}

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

		[JsonProperty("showInputUncertainty")]
		public bool ShowInputUncertainty { get; set; }

		[JsonProperty("showInputCurrentValue")]
		public bool ShowInputCurrentValue { get; set; }

		/// <summary>
		/// Sets every flag to false, the same as the bool default, so flags absent from the JSON
		/// read as off.
		/// </summary>
		public ShowDataAndStatistics()
		{
			ShowFindingData = false;
			ShowFindingRange = false;
			ShowFindingMean = false;
			ShowFindingMedian = false;
			ShowInputUncertainty = false;
			ShowInputCurrentValue = false;
		}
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
		[JsonProperty("showRSquare")]
		public bool ShowRSquare { get; set; }

		[JsonProperty("showTrendlineEquation")]
		public bool ShowTrendlineEquation { get; set; }

		[JsonProperty("types")]
		public List<string> Types { get; set; }
	}

	public class Axis
	{
		[JsonProperty("gridlines")]
		public Gridlines Gridlines { get; set; }

		[JsonProperty("value")]
		public Value Value { get; set; }
	}

	public class Gridlines
	{
		[JsonProperty("auto")]
		public bool Auto { get; set; }

		[JsonProperty("interval")]
		public double Interval { get; set; }
	}

	/// <summary>
	/// Max and Min are kept as strings; turning them into numbers is left to the caller.
	/// </summary>
	public class Value
	{
		[JsonProperty("auto")]
		public bool Auto { get; set; }

		[JsonProperty("max")]
		public string Max { get; set; }

		[JsonProperty("min")]
		public string Min { get; set; }
	}

	public static class Serialize
	{
		/// <summary>
		/// An extension method, so a root can be written back with root.ToJson() under the same
		/// settings FromJson uses.
		/// </summary>
		public static string ToJson( this CChartRoot self)
		{
			return JsonConvert.SerializeObject( self, Converter.Settings);
		}
	}

	internal static class Converter
	{
		/// <summary>
		/// MetadataPropertyHandling.Ignore stops Newtonsoft from reading $type, $id and similar
		/// metadata properties. DateParseHandling.None keeps date-like strings as plain strings,
		/// and the ISO converter treats DateTime values without an offset as UTC.
		/// </summary>
		public static readonly JsonSerializerSettings Settings = new JsonSerializerSettings
		{
			MetadataPropertyHandling           = MetadataPropertyHandling.Ignore,
			DateParseHandling                  = DateParseHandling.None,
			Converters =
			{
				new IsoDateTimeConverter{ DateTimeStyles = DateTimeStyles.AssumeUniversal }
			},
		};
	}
}
