using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace VelvoMex
{
    internal static class NativeMethods
    {
        [DllImport("user32.dll", CharSet = CharSet.Unicode, EntryPoint = "LoadStringW")]
        private static extern int LoadStringW(IntPtr hInstance, uint uID, StringBuilder lpBuffer, int nBufferMax);

        [DllImport("user32.dll", EntryPoint = "SendMessageW")]
        private static extern IntPtr SendMessageW(IntPtr hWnd, uint msg, IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// Loads string uID from the client's resource DLL. Where user32 is missing or lacks the entry (Mono), no
        /// string is loaded and 0 is returned, so the caller keeps its default text.
        /// </summary>
        public static int LoadString(IntPtr hInstance, uint uID, StringBuilder lpBuffer, int nBufferMax)
        {
            try
            {
                return LoadStringW(hInstance, uID, lpBuffer, nBufferMax);
            }
            catch (Exception e) when (e is DllNotFoundException || e is EntryPointNotFoundException)
            {
                return 0;
            }
        }

        /// <summary>
        /// Sends msg to the window hWnd and returns once it is handled. Where there is no user32
        /// (Mono), the message goes through Mono's own window system to the same window procedure.
        /// </summary>
        public static IntPtr SendMessage(IntPtr hWnd, uint msg, IntPtr wParam, IntPtr lParam)
        {
            try
            {
                return SendMessageW(hWnd, msg, wParam, lParam);
            }
            catch (Exception e) when (e is DllNotFoundException || e is EntryPointNotFoundException)
            {
                Type xplatUI = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI");
                Type msgType = typeof(Control).Assembly.GetType("System.Windows.Forms.Msg");
                MethodInfo sendMessage = xplatUI.GetMethod("SendMessage", BindingFlags.Static | BindingFlags.NonPublic, null,
                    new[] { typeof(IntPtr), msgType, typeof(IntPtr), typeof(IntPtr) }, null);
                return (IntPtr)sendMessage.Invoke(null, new object[] { hWnd, Enum.ToObject(msgType, msg), wParam, lParam });
            }
        }
    }
}
