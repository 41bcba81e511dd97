// Example host for 020 GalvaNo: the client's File/Start backstage window. It hosts MasterControl as the native client
// does (adapter window, resource handle, product, project state, starting screen) and prints each DOTNETMESSAGE_* the
// control sends to that window. Run: TruePlannerHost.exe -galvano <FileMasterControl|StartMasterControl|CheckForUpdatesControl>
// [project state] [step ...]; a step is a File menu item (NEW, OPEN, SAVE, SAVEAS, IMPORT, EXPORT, PRINT, SHARING, CLOSE,
// ACCOUNT, OPTIONS), a key the client passes on (Enter, Escape), the text of what to click, or text|name for a named part of that row; with steps given, one runs every 1.5 s and the window then closes.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using GalvaNo;

namespace TruePlannerHost
{
    public class GalvaNoHost : Form
    {
        static readonly string[] MessageNames = { "CANCEL", "NEW_FROMTEMPLATE", "", "OPEN", "SAVE", "SAVEAS", "IMPORT", "EXPORT", "PRINT", "SHARING", "CLOSE", "ACCOUNT", "OPTIONS", "EXIT" };
        public readonly MasterControl MasterControl = new MasterControl();
        public readonly List<string> Received = new List<string>();

        public GalvaNoHost(string startingControl, string projectState)
        {
            Text = "TruePlanner";
            ClientSize = new Size(1000, 700);
            Controls.Add(MasterControl);
            MasterControl.SetAdapterDllPtr(new AdapterWindow(this).Handle);
            MasterControl.SetResourceDllPtr(Marshal.GetHINSTANCE(typeof(GalvaNoHost).Module));
            MasterControl.SetProductName("TruePlanning");
            MasterControl.SetProductVersion(typeof(MasterControl).Assembly.GetName().Version.ToString().Replace('.', ',')); // as "16,4,0,0"
            MasterControl.SetAllowDBConnections(true);
            MasterControl.SetProjectState(projectState);
            MasterControl.SetStartingControl(startingControl);
        }

        public static void Run(string[] args)
        {
            var steps = new Queue<string>(args.Skip(3));
            // After each message the control drops its screens, as the client then closes the backstage: the steps
            // left go on in a new window.
            do
            {
                var host = new GalvaNoHost(args.ElementAtOrDefault(1) ?? "StartMasterControl", args.ElementAtOrDefault(2) ?? "");
                var timer = new Timer { Interval = 1500 };
                timer.Tick += (s, e) =>
                {
                    if (steps.Count == 0 || host.Received.Count > 0) { timer.Stop(); host.Close(); }
                    else host.Step(steps.Dequeue());
                };
                if (steps.Count > 0) host.Shown += (s, e) => timer.Start();
                Application.Run(host);
            } while (steps.Count > 0);
        }

        /// <summary>Chooses a File menu item, passes on a key, or clicks what shows the given text (in this window or a dialog over it).</summary>
        public void Step(string step)
        {
            Globals.FILECONTROL_TYPE item;
            if (Enum.TryParse(step, out item)) { MasterControl.GetFileMasterControl()?.SwitchControl(item); return; }
            if (step == "Enter") { MasterControl.EnterKeyPressed(); return; }
            if (step == "Escape") { MasterControl.EscKeyPressed(); return; }
            Func<Control, IEnumerable<Control>> all = null;
            all = c => new[] { c }.Concat(c.Controls.Cast<Control>().SelectMany(all));
            var parts = step.Split('|'); // text|name: the control of that name in the row that shows the text
            var target = Application.OpenForms.Cast<Form>().Where(f => f != null && !f.IsDisposed).SelectMany(all).LastOrDefault(c => c.Visible && c.Text?.Trim() == parts[0]);
            Console.WriteLine(target == null ? "nothing shows " + parts[0] : "click " + step);
            if (target == null) return;
            // Rows and buttons take their clicks through a transparent control laid over them.
            var overlay = target;
            while (overlay != null && !overlay.Controls.OfType<Globals.TransparentCtrl>().Any()) overlay = overlay.Parent;
            if (parts.Length > 1) target = all(overlay).First(c => c.Name == parts[1]);
            Cursor.Position = target.PointToScreen(new Point(target.Width / 2, target.Height / 2));
            var mouse = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
            foreach (var on in overlay == null ? new[] { "OnClick" } : new[] { "OnMouseDown", "OnMouseUp", "OnMouseClick" })
                typeof(Control).GetMethod(on, BindingFlags.Instance | BindingFlags.NonPublic)
                    .Invoke(overlay?.Controls.OfType<Globals.TransparentCtrl>().First() ?? target, new object[] { on == "OnClick" ? EventArgs.Empty : mouse });
        }

        /// <summary>
        /// The client's adapter window, which the control sends its messages to: lParam is the path, and a template's
        /// JSON comes in wParam. A window of its own, since Mono uses 1025 and 1027 for its own messages to a form.
        /// </summary>
        class AdapterWindow : NativeWindow
        {
            readonly GalvaNoHost _host;

            public AdapterWindow(GalvaNoHost host)
            {
                _host = host;
                CreateHandle(new CreateParams { Caption = "Adapter" });
            }

            protected override void WndProc(ref Message m)
            {
                int index = m.Msg - 1025;
                if (index >= 0 && index < MessageNames.Length && MessageNames[index] != "")
                {
                    var json = m.Msg == 1026 && m.WParam != IntPtr.Zero ? " " + Marshal.PtrToStringUni(m.WParam) : "";
                    _host.Received.Add("DOTNETMESSAGE_" + MessageNames[index] + " " + Marshal.PtrToStringUni(m.LParam) + json);
                    Console.WriteLine(_host.Received.Last());
                    return;
                }
                base.WndProc(ref m);
            }
        }
    }
}
