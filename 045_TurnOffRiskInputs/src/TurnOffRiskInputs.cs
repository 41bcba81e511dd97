namespace TurnOffRiskInputs
{
    using System.Runtime.InteropServices;
    using TruePlannerApi_16_4;
    using TruePlannerAddIn;

    /// <summary>
    /// The add-in's connect class: adds the Tools-menu command "Turn Off Uncertainty Inputs" and opens
    /// TurnOffRiskInputsForm when the client runs it.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class TurnOffRiskInputs : ITruePlannerAddIn
    {
        public const string Title = "Turn Off Uncertainty Inputs";
        private IApplication _applicationObject;

        public void OnConnect(object obj, TPConnectMode tpConnectMode)
        {
            _applicationObject = (IApplication)obj;
            if (tpConnectMode == TPConnectMode.tpConnectModeInteractive)
            {
                _applicationObject.Commands.New(this.GetType().GUID.ToString(), Title, AddInUILocation.ToolsMenu);
            }
        }

        public void OnDisConnect()
        {
            _applicationObject = null;
        }

        public void Exec(string commandName)
        {
            if (commandName == Title)
            {
                TurnOffRiskInputsForm frm = new TurnOffRiskInputsForm();
                frm.Application = _applicationObject;
                frm.AddInId = this.GetType().GUID.ToString();
                frm.Visible = true;
            }
        }
    }
}
