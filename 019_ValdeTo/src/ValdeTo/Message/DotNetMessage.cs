using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace ValdeTo.Message
{
    /// <summary>
    /// Messages from the search control to the client's adapter window.
    /// </summary>
    public static class DotNetMessage
    {
        [DllImport("user32.dll", EntryPoint = "SendMessageW")]
        private static extern IntPtr SendMessage(IntPtr hWnd, uint wMsg, IntPtr wParam, IntPtr lParam);

        /// <summary>The adapter window that receives the messages; zero while no host has set it.</summary>
        public static IntPtr AdapterDllPtr { get; set; }

        /// <summary>
        /// Sends wMsg with text as lParam to the adapter window and returns once the window has handled it. Mono's
        /// user32 only prints the call, so there the message goes through Mono's own window system to the WndProc
        /// of the window in this process that owns the handle.
        /// </summary>
        public static void SendMessageBack(uint wMsg, string text)
        {
            if (AdapterDllPtr == IntPtr.Zero)
            {
                return;
            }

            IntPtr lParam = Marshal.StringToCoTaskMemUni(text);
            try
            {
                if (Type.GetType("Mono.Runtime") == null)
                {
                    SendMessage(AdapterDllPtr, wMsg, IntPtr.Zero, lParam);
                }
                else
                {
                    var args = new object[] { System.Windows.Forms.Message.Create(AdapterDllPtr, (int)wMsg, IntPtr.Zero, lParam) };
                    typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI")
                        .GetMethod("SendMessage", System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic, null, new[] { typeof(System.Windows.Forms.Message).MakeByRefType() }, null)
                        .Invoke(null, args);
                }
            }
            finally
            {
                Marshal.FreeCoTaskMem(lParam);
            }
        }
    }
}
