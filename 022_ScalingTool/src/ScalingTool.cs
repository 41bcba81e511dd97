/*
 * Connects to the host planner application: it stores the host object, adds a "Scaling Tool"
 * Tools-menu command keyed by this class's GUID when the connection is interactive, and opens a
 * form bound to the host when that command runs.
 */
namespace ScalingTool
{
    using System.Windows.Forms;
    using Microsoft.Win32;
    using TruePlannerApi_16_4;
    using TruePlannerAddIn;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class ScalingTool : ITruePlannerAddIn
    {
        private IApplication _applicationObject;

        public void OnConnect(object obj, TPConnectMode tpConnectMode)
        {
            _applicationObject = (IApplication)obj;
            // Only interactive connections register the menu command; other modes just keep the
            // host reference.
            if (tpConnectMode == TPConnectMode.tpConnectModeInteractive)
            {
                Commands commands = _applicationObject.Commands;
                // Any exception from command registration is caught and ignored, so connecting
                // still completes.
                try
                {
                    string progID = this.GetType().GUID.ToString();
                    string title = "Scaling Tool";
                    AddInUILocation uiLocation = AddInUILocation.ToolsMenu;
                    commands.New(progID, title, uiLocation);
                }
                catch
                {
                }
            }
        }

        public void OnDisConnect()
        {
            if (_applicationObject != null)
            {
                Marshal.ReleaseComObject(_applicationObject);
            }
        }

        public void Exec(string commandName)
        {
            // This string must match the title registered in OnConnect.
            if (commandName == "Scaling Tool")
            {
                ScalingToolForm frm = new ScalingToolForm();
                frm.Application = _applicationObject;
                frm.AddInId = this.GetType().GUID.ToString();
                frm.Visible = true;
            }
        }
    }
}
