using System;
using System.Runtime.InteropServices;

namespace VelvoMex
{
    /// <summary>
    /// What the native client calls on PRICEChartControl, which has no class interface of its own.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IPRICEChartInterface
    {
        void SetAdapterDllPtr(IntPtr adapterDllPtr);
        void SetResourceDllPtr(IntPtr resourceDllPtr);
        int CreateChart(string xml, bool isPreview, bool hideConfigration);
        void GraphPoints();
        bool IsTrendlineValid();
        void ExportChartImage(string chartXML, string fileName, int width, int height);
        byte[] GetImageBytes(string chartXML);
        string GetTrendlineEquationForm();
        string GetHistoricalData();
        void PrintChart();
        void CopyChart();
        void ResizeChart();
        void SetChartConfiguration(string name, string value);
        string GetChartConfiguration(string name);
        string GetChartProperty(string name);
        string GetErrorMessage();
    }
}
