// Stand-in for WPF's PresentationFramework, which Mono does not have: only the message box types that the
// engines of the WPF programs name. Loaded at run time under Mono in place of the framework's assembly
// (Windows takes its own from the GAC); programs compile against the real reference assemblies.
[assembly: System.Reflection.AssemblyVersion("4.0.0.0")]

namespace System.Windows
{
    public enum MessageBoxResult { None = 0, OK = 1, Cancel = 2, Yes = 6, No = 7 }
    public enum MessageBoxButton { OK = 0, OKCancel = 1, YesNoCancel = 3, YesNo = 4 }
    public enum MessageBoxImage { None = 0, Hand = 16, Stop = 16, Error = 16, Question = 32, Exclamation = 48, Warning = 48, Asterisk = 64, Information = 64 }

    /// <summary>No window can be shown here: showing a box fails.</summary>
    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText) { throw new NotSupportedException("WPF windows cannot be shown under Mono."); }
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button) { throw new NotSupportedException("WPF windows cannot be shown under Mono."); }
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon) { throw new NotSupportedException("WPF windows cannot be shown under Mono."); }
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon, MessageBoxResult defaultResult) { throw new NotSupportedException("WPF windows cannot be shown under Mono."); }
    }

    /// <summary>Empty bases, so that Mono can load a WPF program's App and window types, as WCF's lookup of a
    /// configured contract does when it scans every loaded type (004).</summary>
    public class Application { }
    public class Window { }
}
