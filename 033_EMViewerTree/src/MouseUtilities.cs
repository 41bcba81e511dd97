using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Media;

namespace EMViewerTree
{
    /// <summary>
    /// The pointer's position while a drag is under way, when Mouse.GetPosition is not updated:
    /// read from the system cursor and turned into the coordinates of the given visual.
    /// </summary>
    public static class MouseUtilities
    {
        [StructLayout(LayoutKind.Sequential)]
        private struct Win32Point
        {
            public int X;
            public int Y;
        }

        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(ref Win32Point pt);

        public static Point GetMousePosition(Visual relativeTo)
        {
            Win32Point mouse = new Win32Point();
            GetCursorPos(ref mouse);
            return relativeTo.PointFromScreen(new Point(mouse.X, mouse.Y));
        }
    }
}
