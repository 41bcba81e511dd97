// Stand-in for MvvmFoundation.Wpf (not served): a view-model base that raises PropertyChanged, a command that
// runs a delegate, and a messenger that calls what is registered under a message name.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Windows.Input;

namespace MvvmFoundation.Wpf
{
    public abstract class ObservableObject : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }
    }

    /// <summary>Runs the delegate; it can always run.</summary>
    public class RelayCommand : ICommand
    {
        private readonly Action _execute;

        public RelayCommand(Action execute)
        {
            if (execute == null) throw new ArgumentNullException("execute");
            _execute = execute;
        }

        public event EventHandler CanExecuteChanged { add { } remove { } }

        public bool CanExecute(object parameter) { return true; }
        public void Execute(object parameter) { _execute(); }
    }

    /// <summary>Calls every callback registered under a message, in the order registered, with the message's parameter.</summary>
    public class Messenger
    {
        private readonly Dictionary<string, List<Delegate>> _callbacks = new Dictionary<string, List<Delegate>>();

        public void Register(string message, Action callback) { Add(message, callback); }
        public void Register<T>(string message, Action<T> callback) { Add(message, callback); }

        private void Add(string message, Delegate callback)
        {
            if (string.IsNullOrEmpty(message)) throw new ArgumentException("'message' cannot be null or empty.");
            if (callback == null) throw new ArgumentNullException("callback");
            List<Delegate> list;
            lock (_callbacks)
            {
                if (!_callbacks.TryGetValue(message, out list)) _callbacks[message] = list = new List<Delegate>();
                list.Add(callback);
            }
        }

        public void NotifyColleagues(string message) { Notify(message, new object[0]); }

        public void NotifyColleagues(string message, object parameter)
        {
            Notify(message, new[] { parameter });
        }

        private void Notify(string message, object[] parameters)
        {
            List<Delegate> list;
            lock (_callbacks)
            {
                if (!_callbacks.TryGetValue(message, out list)) return;
                list = new List<Delegate>(list);
            }
            foreach (Delegate callback in list)
            {
                bool takesParameter = callback.GetType().GetMethod("Invoke").GetParameters().Length > 0;
                try
                {
                    callback.DynamicInvoke(!takesParameter ? new object[0] : parameters.Length == 0 ? new object[] { null } : parameters);
                }
                catch (TargetInvocationException e)
                {
                    ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                }
            }
        }
    }
}
