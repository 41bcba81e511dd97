using System;
using System.Runtime.InteropServices;
using VelvoMex.Model;

namespace VelvoMex
{
    /// <summary>
    /// Messages from the chart control to the client's adapter window.
    /// </summary>
    public static class DotNetChartMessage
    {
        /// <summary>
        /// The adapter window that receives the messages; zero while no host has set it.
        /// </summary>
        public static IntPtr AdapterDllPtr { get; set; }

        /// <summary>
        /// WM_APP + 1 (Mono's window system keeps WM_USER + 1 for its own use). lParam is the chart
        /// configuration as JSON ({"chartConfiguration":...}), a UTF-16 string that is valid only
        /// while the receiver handles the message.
        /// </summary>
        public const UInt32 DOTNETCHARTMESSAGE_UPDATECHARTCONFIGURATION = 0x8001;

        /// <summary>
        /// Sends wMsg with wParam and obj (a CChartRoot, as JSON) to the adapter window, and
        /// returns after the window has handled it.
        /// </summary>
        public static void SendMessageBack(UInt32 wMsg, UInt32 wParam, Object obj)
        {
            if (AdapterDllPtr == IntPtr.Zero)
            {
                return;
            }

            string json = obj is CChartRoot ? ((CChartRoot)obj).ToJson() : "";
            IntPtr lParam = Marshal.StringToCoTaskMemUni(json);
            try
            {
                NativeMethods.SendMessage(AdapterDllPtr, wMsg, (IntPtr)(long)wParam, lParam);
            }
            finally
            {
                Marshal.FreeCoTaskMem(lParam);
            }
        }
    }
}
