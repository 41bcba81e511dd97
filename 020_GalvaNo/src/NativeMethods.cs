using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace GalvaNo
{
    internal static class NativeMethods
    {
        [DllImport("user32.dll", CharSet = CharSet.Unicode, EntryPoint = "LoadStringW")]
        private static extern int LoadStringW(IntPtr hInstance, uint uID, StringBuilder lpBuffer, int nBufferMax);

        /// <summary>
        /// Loads string uID from the client's resource DLL. Where user32 lacks it (Mono), no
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
        /// Sends a window message and waits until the window has handled it. Mono's user32 only
        /// prints the call, so there the message goes through Mono's own windowing layer to the
        /// WndProc of the window in this process that owns the handle.
        /// </summary>
        public static IntPtr SendMessage(int hwnd, uint wMsg, IntPtr wParam, IntPtr lParam)
        {
            if (Type.GetType("Mono.Runtime") == null)
            {
                return DotNetMessage.SendMessage(hwnd, wMsg, wParam, lParam);
            }
            else
            {
                var message = Message.Create((IntPtr)hwnd, (int)wMsg, wParam, lParam);
                var args = new object[] { message };
                typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI")
                    .GetMethod("SendMessage", System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic, null, new[] { typeof(Message).MakeByRefType() }, null)
                    .Invoke(null, args);
                return ((Message)args[0]).Result;
            }
        }
    }
}
