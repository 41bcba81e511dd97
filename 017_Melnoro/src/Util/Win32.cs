using System;
using System.Runtime.InteropServices;

namespace Melnoro.Util
{
    /// <summary>The user32/kernel32 calls the forms and the windows hook use.</summary>
    public static class Win32
    {
        public enum HookType
        {
            WH_GETMESSAGE = 3
        }

        public delegate int HookProc(int code, IntPtr wParam, IntPtr lParam);

        [DllImport("user32.dll")]
        public static extern IntPtr SetWindowsHookEx(HookType code, HookProc func, IntPtr hInstance, int threadID);

        [DllImport("user32.dll")]
        public static extern int UnhookWindowsHookEx(IntPtr hhook);

        [DllImport("user32.dll")]
        public static extern int CallNextHookEx(IntPtr hhook, int code, IntPtr wParam, IntPtr lParam);

        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        private static extern int SendMessageNative(IntPtr hWnd, int msg, int wParam, int lParam);

        /// <summary>Sends a window message; where the system has no user32 (Mono off Windows) nothing is sent and 0 comes back.</summary>
        public static int SendMessage(IntPtr hWnd, int msg, int wParam, int lParam)
        {
            try
            {
                return SendMessageNative(hWnd, msg, wParam, lParam);
            }
            catch (DllNotFoundException)
            {
                return 0;
            }
        }

        [DllImport("user32.dll")]
        public static extern IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);

        [DllImport("kernel32.dll")]
        public static extern int GetCurrentThreadId();
    }
}

namespace Melnoro.PlugIn.Forms
{
    using System;
    using Melnoro.Util;

    /// <summary>
    /// A windows hook on the current thread: a subclass sets m_filterFunc, Install hooks it in and
    /// Uninstall takes it out. Where the system has no user32 (Mono off Windows) nothing is hooked.
    /// </summary>
    public class LocalWindowsHook
    {
        protected IntPtr m_hhook = IntPtr.Zero;
        protected Win32.HookProc m_filterFunc;
        protected Win32.HookType m_hookType;

        public LocalWindowsHook(Win32.HookType hook)
        {
            m_hookType = hook;
        }

        public bool IsInstalled
        {
            get { return m_hhook != IntPtr.Zero; }
        }

        public void Install()
        {
            try
            {
                m_hhook = Win32.SetWindowsHookEx(m_hookType, m_filterFunc, IntPtr.Zero, Win32.GetCurrentThreadId());
            }
            catch (DllNotFoundException)
            {
            }
            catch (EntryPointNotFoundException)
            {
            }
        }

        public void Uninstall()
        {
            Win32.UnhookWindowsHookEx(m_hhook);
            m_hhook = IntPtr.Zero;
        }
    }
}
