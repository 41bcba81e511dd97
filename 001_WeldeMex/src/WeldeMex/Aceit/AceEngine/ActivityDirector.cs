/*
 * Wraps a native session activity record that holds undo and redo stacks, and exposes their tops,
 * emptiness checks, clearing and listener registration. Most members that touch the native record
 * first copy m_Activities into a local and treat a null pointer as an empty session, returning
 * false, true or null, or doing nothing. They then call GC.KeepAlive(this) after the native call
 * so this object stays reachable until that call finishes. An ActionListener forwards each action
 * it receives to the private OnAction, which raises ActionOccurred with the action and its
 * direction. Delegate actions are looked up by the assembly-qualified name of their type.
 */
using System;
using System.Runtime.InteropServices;
using WeldeMex.Aceit.AcesFile;
using WeldeMex.Aceit.Util.Wpf;

namespace WeldeMex.Aceit.AceEngine
{
    public partial class ActivityDirector : TimeStampConverter, IDisposable
    {
        public delegate void ActionEventHandler(object source, ActionArgs e);

        /// <summary>
        /// Immutable event payload: both values are set in the constructor and exposed read-only.
        /// </summary>
        public class ActionArgs : EventArgs
        {
            private AceAction m_Action = null;
            private ActionDirectionEnum m_Direction;

            public ActionArgs(AceAction Action, ActionDirectionEnum Direction)
            {
                m_Action = Action;
                m_Direction = Direction;
            }

            public AceAction Action
            {
                get { return m_Action; }
            }

            public ActionDirectionEnum Direction
            {
                get { return m_Direction; }
            }

        }

        /// <summary>
        /// May be null; each member below that dereferences it checks for null first.
        /// </summary>
        private unsafe TSessionActivities* m_Activities = null;
        private bool m_IsPersonal = false;

        public bool IsLinked { get { return !m_IsPersonal; } }

        public event ActionEventHandler ActionOccurred;

        private void OnAction(AceAction Action, ActionDirectionEnum Direction)
        {
            // Copy to a temporary variable to be thread-safe.
            ActionEventHandler action_handler = this.ActionOccurred;
            ActionArgs action_args = new ActionArgs(Action, Direction);
            // Testing the local rather than the event field means that an unsubscribe on another
            // thread, between the check and the call, cannot leave a null handler to invoke.
            if (action_handler != null)
                action_handler(this, action_args);
        }

        /// <summary>
        /// Bridges IListener callbacks back to this director; it holds the director so
        /// notifications can reach the private OnAction.
        /// </summary>
        private class ActionListener : IListener
        {
            ActivityDirector m_Director = null;

            public ActionListener(ActivityDirector Director)
            {
                m_Director = Director;
            }

            /// <summary>
            /// Reports ActionTypeEnum.All, no delegate type and false for both flags; these members
            /// are virtual, so a subclass can narrow them.
            /// </summary>
            public virtual ActionTypeEnum EngineType { get { return ActionTypeEnum.All; } }
            public virtual Type DelegateType { get { return null; } }
            public virtual bool CheckInheritedDelegates { get { return false; } }
            public virtual bool AlwaysListen { get { return false; } }

            public virtual void OnAction(AceAction Action, ActionDirectionEnum Direction)
            {
                // Reads the field once into a local so the null check and the call see the same
                // reference.
                ActivityDirector ad = m_Director;
                if (ad != null)
                {
                    ad.OnAction(Action, Direction);
                }
            }
        }

        private ActionListener m_ActionListener = null;

        public unsafe AceAction TopRedoAction
        {
            get
            {
                TSessionActivities* activities = m_Activities;
                if ((activities != null) && !activities->RedoStackEmpty())
                {
                    // A new AceAction wrapper is created on each successful read, so repeated
                    // reads return distinct objects.
                    var action = activities->PeekRedoStack(false);
                    if (action != null)
                    {
                        GC.KeepAlive(this);
                        return new AceAction(action);
                    }
                }
                // Reached when there is no native record, when the redo stack is empty, or when
                // the peek yields null.
                GC.KeepAlive(this);
                return null;
            }
        }

        public ObservableCollection<AceAction> RedoStack
        {
            get
            {
                return this.GetRedoStack(true);
            }
        }

        public unsafe AceAction TopUndoAction
        {
            get
            {
                TSessionActivities* activities = m_Activities;
                // Mirrors TopRedoAction against the undo stack, with the same three ways to return
                // null.
                if ((activities != null) && !activities->UndoStackEmpty())
                {
                    var action = activities->PeekUndoStack(false);
                    if (action != null)
                    {
                        GC.KeepAlive(this);
                        return new AceAction(action);
                    }
                }
                GC.KeepAlive(this);
                return null;
            }
        }

        public ObservableCollection<AceAction> UndoStack
        {
            get
            {
                return this.GetUndoStack(true);
            }
        }

        public unsafe bool HasUndo
        {
            [return: MarshalAs(UnmanagedType.I1)]
            get
            {
                bool value;
                TSessionActivities* activities = m_Activities;
                if (activities != null)
                {
                    value = activities->HasUndo();
                }
                else
                {
                    value = false;
                }
                GC.KeepAlive(this);
                return value;
            }
        }

        public unsafe bool HasRedo
        {
            [return: MarshalAs(UnmanagedType.I1)]
            get
            {
                bool value;
                TSessionActivities* activities = m_Activities;
                if (activities != null)
                {
                    value = activities->HasRedo();
                }
                else
                {
                    value = false;
                }
                GC.KeepAlive(this);
                return value;
            }
        }

        /// <summary>
        /// Gets current delegate action of type T when internal engine calculations are taking place
        /// </summary>
        /// <returns>null if not in an undo or redo action</returns>
        public T GetCurrentDelegateAction<T>() where T : AceAction
        {
            // The lookup is made only while undoing or redoing; outside an undo or redo
            // this returns null.
            if (this.IsUndoing || this.IsRedoing)
            {
                // The lookup key is the assembly-qualified name of T, taken from
                // AceAction.GetDelegateName.
                AceAction action = this.GetCurrentDelegateAction(AceAction.GetDelegateName(typeof(T)));
                if (action != null)
                {
                    // The parameters returned for ActionTypeEnum.Delegate are cast to T; a null
                    // result comes back as null, while an object of another type throws
                    // InvalidCastException.
                    return (T)action.GetParameters(ActionTypeEnum.Delegate);
                }
            }
            return default(T);
        }

        /// <summary>
        /// Returns true if the given type of action set the current action.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        public bool HasCurrentDelegateAction<T>() where T : AceAction
        {
            // Unlike GetCurrentDelegateAction<T>, this does not check IsUndoing or IsRedoing
            // before the lookup, and it tests only the found action, not its parameters.
            return this.GetCurrentDelegateAction(AceAction.GetDelegateName(typeof(T))) != null;
        }

        [return: MarshalAs(UnmanagedType.I1)]
        public unsafe bool IsUndoStackEmpty()
        {
            TSessionActivities* activities = m_Activities;
            if (activities != null)
            {
                bool value = activities->UndoStackEmpty();
                GC.KeepAlive(this);
                return value;
            }
            GC.KeepAlive(this);
            // A missing native record counts as an empty stack, so this returns true.
            return true;
        }

        [return: MarshalAs(UnmanagedType.I1)]
        public unsafe bool IsRedoStackEmpty()
        {
            TSessionActivities* activities = m_Activities;
            if (activities != null)
            {
                bool value = activities->RedoStackEmpty();
                GC.KeepAlive(this);
                return value;
            }
            GC.KeepAlive(this);
            return true;
        }

        public unsafe void ClearUndoStack()
        {
            TSessionActivities* activities = m_Activities;
            if (activities != null)
            {
                activities->ClearUndoStack();
            }
            GC.KeepAlive(this);
            return;
        }

        public unsafe void ClearRedoStack()
        {
            TSessionActivities* activities = m_Activities;
            if (activities != null)
            {
                activities->ClearRedoStack();
            }
            GC.KeepAlive(this);
            return;
        }

        public unsafe void Register(IListener Listener)
        {
            TSessionActivities* activities = m_Activities;
            // With no native record the listener is not registered, and the caller gets no signal
            // of that.
            if (activities != null)
            {
                activities->Register(Listener);
            }
            GC.KeepAlive(this);
        }

        public unsafe void Unregister(IListener Listener)
        {
            TSessionActivities* activities = m_Activities;
            if (activities != null)
            {
                activities->Unregister(Listener);
            }
            GC.KeepAlive(this);
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.I1)] bool disposing)
        {
            if (disposing)
            {
                // ReleaseResources runs only on an explicit Dispose, not when disposing is false.
                ReleaseResources();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
