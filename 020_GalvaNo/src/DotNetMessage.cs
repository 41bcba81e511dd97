/*
 * Sends window messages through user32 SendMessage to a native window whose handle is held in
 * AdapterDllPtr. SendMessageBack turns a selected object into a file string and, for a template, a
 * JSON string. It copies both into unmanaged UTF-16 memory, sends them with the given message
 * code, then raises disposeResource if any handler is attached. The DOTNETMESSAGE_ fields hold the
 * message codes, and AdapterDllPtr must be set before sending because every call targets that
 * handle.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;


using GalvaNo;

namespace GalvaNo
{
    /// <summary>
    /// Summary description for DotNetMessage.
    /// </summary>
    public static class DotNetMessage
    {
        /// <summary>
        /// Signature for disposeResource handlers, which SendMessageBack raises after each send
        /// with no arguments.
        /// </summary>
        public delegate void DisposeResourceHandler();

        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        public static extern IntPtr SendMessage(int hwnd, uint wMsg, IntPtr wParam, IntPtr lParam);

        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        public static extern int SendMessage(int hwnd, uint wMsg, int wParam, string lParam);

        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        public static extern int SendMessage(int hwnd, uint wMsg, int wParam, out int lParam);

        /// <summary>
        /// GetNbFiles and GetFileNames are further typed views of the same SendMessage entry point;
        /// GetFileNames marshals the IntPtr array as a native pointer array in wParam.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        public static extern int GetNbFiles(int hwnd, uint wMsg, int wParam, int lParam);

        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        public static extern int GetFileNames(int hwnd, uint wMsg, [MarshalAs(UnmanagedType.LPArray)] IntPtr[] wParam, int lParam);

        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        public static extern int SendMessage(int hwnd, uint wMsg, int wParam, System.Text.StringBuilder lParam);
        // wMessage:
        // DOTNETMESSAGE_CANCEL:         Trigger On_DotNetCancel event
        // DOTNETMESSAGE_NEW_FROMTEMPLATE	Trigger On_DotNetNewFromTemplate event
        // DOTNETMESSAGE_OPEN				Trigger On_DotNetOpen event
        // DOTNETMESSAGE_SAVE				Trigger On_DotNetSave event
        // DOTNETMESSAGE_SAVEAS				Trigger On_DotNetSaveAs event
        // DOTNETMESSAGE_IMPORT				Trigger On_DotNetImport event
        // DOTNETMESSAGE_EXPORT				Trigger On_DotNetExport event
        // DOTNETMESSAGE_PRINT				Trigger On_DotNetPrint event
        // DOTNETMESSAGE_SHARING				Trigger On_DotNetSharing event
        // DOTNETMESSAGE_CLOSE				Trigger On_DotNetClose event
        // DOTNETMESSAGE_ACCOUNT				Trigger On_DotNetAccount event
        // DOTNETMESSAGE_OPTIONS				Trigger On_DotNetOptions event
        // DOTNETMESSAGE_EXIT				Trigger On_DotNetExit event

        public static event DisposeResourceHandler disposeResource;

        /// <summary>
        /// Target window handle, passed to SendMessage as a 32-bit int via ToInt32; it is
        /// IntPtr.Zero until set.
        /// </summary>
        private static IntPtr _adapterDllPtr;
        public static IntPtr AdapterDllPtr
        {
            get { return _adapterDllPtr; }
            set { _adapterDllPtr = value; }
        }

        public static void SendMessageBack(UInt32 wMsg, UInt32 wParam, Object obj)
        {
            // Both start empty, so a null or unmatched obj sends an empty file string and takes
            // the wParam branch below.
            string file = "";
            string json = "";
            if (obj != null)
            {
                // Types are compared exactly with GetType, so a subclass of any of these types
                // matches no branch and leaves file empty.
                if (obj.GetType() == typeof(TPDotNetDll.Templates.Template))
                {
                    file = ((TPDotNetDll.Templates.Template)obj).LocalPath;
                    json = ((TPDotNetDll.Templates.Template)obj).GetSelectedCoTreeJson();    // Getting the json from the template already has the check information parsed
                }
                else if (obj.GetType() == typeof(Place))
                {
                    file = ((Place)obj).CompleteInformation;
                }
                else if (obj.GetType() == typeof(PlaceSwitch) && ((PlaceSwitch)obj).Switch == Globals.PLACESWITCH.DATABASE)
                {
                    // A PlaceSwitch sends its name only when its Switch is DATABASE; any other
                    // switch falls through with file empty.
                    file = ((PlaceSwitch)obj).PlaceName;
                }
                else if (obj.GetType() == typeof(ComputerFolder))
                {
                    file = ((ComputerFolder)obj).Path;
                }
                else if (obj.GetType() == typeof(string))
                {
                    file = (string)obj;
                }
            }

            IntPtr ptr;
            // Only a template whose selected JSON is non-empty takes this branch, and then the
            // JSON pointer goes in place of the caller's wParam, which is ignored.
            if (json.Length > 0)
            {
                // StringToCoTaskMemUni copies each string into COM task memory as UTF-16, and the
                // resulting pointers go in wParam and lParam.
                ptr = NativeMethods.SendMessage(_adapterDllPtr.ToInt32(), wMsg, Marshal.StringToCoTaskMemUni(json), Marshal.StringToCoTaskMemUni(file));
            }
            else
            {
                ptr = NativeMethods.SendMessage(_adapterDllPtr.ToInt32(), wMsg, (IntPtr)(long)wParam, Marshal.StringToCoTaskMemUni(file));
            }
            Marshal.FreeCoTaskMem(ptr);
            // Raised after every send, whatever obj was; the null check skips it when no handler
            // is attached.
            if (disposeResource != null)
            {
                disposeResource();
            }
        }

        /// <summary>
        /// Codes start at 1025, one above the Windows WM_USER base of 1024, which begins the range
        /// for application-defined messages; these are mutable static fields, not constants.
        /// </summary>
        public static UInt32 DOTNETMESSAGE_CANCEL = 1025;
        public static UInt32 DOTNETMESSAGE_NEW_FROMTEMPLATE = 1026;
        public static UInt32 DOTNETMESSAGE_OPEN = 1028;
        public static UInt32 DOTNETMESSAGE_SAVE = 1029;
        public static UInt32 DOTNETMESSAGE_SAVEAS = 1030;
        public static UInt32 DOTNETMESSAGE_IMPORT = 1031;
        public static UInt32 DOTNETMESSAGE_EXPORT = 1032;
        public static UInt32 DOTNETMESSAGE_PRINT = 1033;
        public static UInt32 DOTNETMESSAGE_SHARING = 1034;
        public static UInt32 DOTNETMESSAGE_CLOSE = 1035;
        public static UInt32 DOTNETMESSAGE_ACCOUNT = 1036;
        public static UInt32 DOTNETMESSAGE_OPTIONS = 1037;
        public static UInt32 DOTNETMESSAGE_EXIT = 1038;
    }

}
