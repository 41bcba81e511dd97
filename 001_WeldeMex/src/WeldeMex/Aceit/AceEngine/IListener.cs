using System;

namespace WeldeMex.Aceit.AceEngine
{
    public enum ActionDirectionEnum { Do, Undo, Redo }

    public enum ActionTypeEnum { All, Delegate }

    /// <summary>The object an undoable action works on.</summary>
    public interface IActionable
    {
    }

    /// <summary>Hears the actions that the activity director does, undoes and redoes.</summary>
    public interface IListener
    {
        ActionTypeEnum EngineType { get; }
        Type DelegateType { get; }
        bool CheckInheritedDelegates { get; }
        bool AlwaysListen { get; }
        void OnAction(AceAction Action, ActionDirectionEnum Direction);
    }
}
