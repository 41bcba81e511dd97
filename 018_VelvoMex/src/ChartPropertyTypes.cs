using System;
using System.ComponentModel;

namespace VelvoMex
{
    /// <summary>
    /// Trendline types shown in the grid; several may be chosen at once.
    /// </summary>
    [Flags]
    public enum TrendlineTypeEnum
    {
        None = 0,
        Exponential = 1,
        Linear = 2,
        Logarithmic = 4,
        Polynomial = 8,
        Power = 16,
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class XAxisValue : GlobalizedObject
    {
        [GlobalizedProperty("Auto", Description = "Set the axis limits automatically.", Identifier = "X Axis.Value.Auto")]
        [TypeConverter(typeof(YesNoConverter))]
        public bool Auto { get; set; }

        [GlobalizedProperty("Max", Description = "Maximum value of the axis.", Identifier = "X Axis.Value.Max")]
        public double Max { get; set; }

        [GlobalizedProperty("Min", Description = "Minimum value of the axis.", Identifier = "X Axis.Value.Min")]
        public double Min { get; set; }

        public override string ToString() { return ""; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class YAxisValue : GlobalizedObject
    {
        [GlobalizedProperty("Auto", Description = "Set the axis limits automatically.", Identifier = "Y Axis.Value.Auto")]
        [TypeConverter(typeof(YesNoConverter))]
        public bool Auto { get; set; }

        [GlobalizedProperty("Max", Description = "Maximum value of the axis.", Identifier = "Y Axis.Value.Max")]
        public double Max { get; set; }

        [GlobalizedProperty("Min", Description = "Minimum value of the axis.", Identifier = "Y Axis.Value.Min")]
        public double Min { get; set; }

        public override string ToString() { return ""; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class XAxisGridLines : GlobalizedObject
    {
        [GlobalizedProperty("Auto", Description = "Set the grid line interval automatically.", Identifier = "X Axis.Grid Lines.Auto")]
        [TypeConverter(typeof(YesNoConverter))]
        public bool Auto { get; set; }

        [GlobalizedProperty("Interval", Description = "Interval between the grid lines.", Identifier = "X Axis.Grid Lines.Interval")]
        public double Interval { get; set; }

        public override string ToString() { return ""; }
    }

    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class YAxisGridLines : GlobalizedObject
    {
        [GlobalizedProperty("Auto", Description = "Set the grid line interval automatically.", Identifier = "Y Axis.Grid Lines.Auto")]
        [TypeConverter(typeof(YesNoConverter))]
        public bool Auto { get; set; }

        [GlobalizedProperty("Interval", Description = "Interval between the grid lines.", Identifier = "Y Axis.Grid Lines.Interval")]
        public double Interval { get; set; }

        public override string ToString() { return ""; }
    }
}
