// Stand-in for the cost tool client's add-in API (TruePlannerApi_16_4 and TruePlannerAddIn): the members the
// add-ins 022 and 045 call. The client (examples/TruePlannerHost) implements IApplication and Commands;
// the project objects come from the cost tool's stand-in.
using System.Collections;

namespace TruePlannerApi_16_4
{
    public enum AddInUILocation { ToolsMenu }

    /// <summary>The client as an add-in sees it.</summary>
    public interface IApplication
    {
        Commands Commands { get; }
        Project CurrentProject { get; }
        /// <summary>Tells the client that the add-in's window has closed.</summary>
        void OnAddInClose(string addInId);
    }

    public interface Commands
    {
        /// <summary>Adds a command that the client passes back to the add-in's Exec under its title.</summary>
        void New(string progID, string title, AddInUILocation uiLocation);
    }

    public interface Project
    {
        CostObjects CostObjects { get; }
        CostObject SelectedCostObject { get; }
    }

    /// <summary>The project's cost objects, each directly before its descendants.</summary>
    public interface CostObjects : IEnumerable { }

    public interface CostObject
    {
        string Path { get; }
        int Level { get; }
        Inputs Inputs { get; }
    }

    public interface Inputs : IEnumerable { }

    public interface Input
    {
        InputDefinition Definition { get; }
        bool ApplyRisk { get; set; }
    }

    public interface InputDefinition
    {
        bool IsRiskInput { get; }
    }
}

namespace TruePlannerAddIn
{
    public enum TPConnectMode { tpConnectModeInteractive, tpConnectModeBatch }

    /// <summary>What the client calls on each add-in it loads.</summary>
    public interface ITruePlannerAddIn
    {
        void OnConnect(object obj, TPConnectMode tpConnectMode);
        void OnDisConnect();
        void Exec(string commandName);
    }
}
