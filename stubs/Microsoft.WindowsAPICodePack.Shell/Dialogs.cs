// Stand-in for Microsoft.WindowsAPICodePack.Dialogs (not served): the common open and save dialogs hand on to
// WPF's file dialogs, and the folder picker to the WinForms folder browser.
using System.Collections.ObjectModel;
using System.Linq;

namespace Microsoft.WindowsAPICodePack.Dialogs
{
    public enum CommonFileDialogResult { None, Ok, Cancel }

    public class CommonFileDialogFilter
    {
        /// <summary>extensionList holds extensions such as "*.docx" or "docx", separated by ';' or ','.</summary>
        public CommonFileDialogFilter(string displayName, string extensionList)
        {
            DisplayName = displayName;
            Extensions = new Collection<string>();
            foreach (string e in extensionList.Split(';', ',')) if (e.Trim().Length > 0) Extensions.Add(e.Trim().TrimStart('*', '.'));
        }

        public string DisplayName { get; set; }
        public Collection<string> Extensions { get; private set; }

        internal string ToFilterString()
        {
            string patterns = string.Join(";", Extensions.Select(e => "*." + e));
            return DisplayName + " (" + patterns + ")|" + patterns;
        }
    }

    public abstract class CommonFileDialog
    {
        protected CommonFileDialog() { Filters = new Collection<CommonFileDialogFilter>(); }

        public string Title { get; set; }
        public string DefaultDirectory { get; set; }
        public string InitialDirectory { get; set; }
        public string DefaultExtension { get; set; }
        public string DefaultFileName { get; set; }
        public bool EnsurePathExists { get; set; }
        public Collection<CommonFileDialogFilter> Filters { get; private set; }
        public string FileName { get; protected set; }

        public CommonFileDialogResult ShowDialog() { return Show() ? CommonFileDialogResult.Ok : CommonFileDialogResult.Cancel; }

        protected abstract bool Show();

        protected bool ShowFileDialog(Microsoft.Win32.FileDialog dialog)
        {
            dialog.Title = Title;
            dialog.InitialDirectory = InitialDirectory ?? DefaultDirectory;
            dialog.DefaultExt = DefaultExtension;
            dialog.FileName = DefaultFileName ?? "";
            dialog.CheckPathExists = EnsurePathExists;
            dialog.Filter = string.Join("|", Filters.Select(f => f.ToFilterString()));
            if (dialog.ShowDialog() != true) return false;
            FileName = dialog.FileName;
            return true;
        }
    }

    public class CommonOpenFileDialog : CommonFileDialog
    {
        public bool IsFolderPicker { get; set; }

        protected override bool Show()
        {
            if (!IsFolderPicker) return ShowFileDialog(new Microsoft.Win32.OpenFileDialog());
            using (System.Windows.Forms.FolderBrowserDialog dialog = new System.Windows.Forms.FolderBrowserDialog { Description = Title, SelectedPath = InitialDirectory ?? DefaultDirectory ?? "" })
            {
                if (dialog.ShowDialog() != System.Windows.Forms.DialogResult.OK) return false;
                FileName = dialog.SelectedPath;
                return true;
            }
        }
    }

    public class CommonSaveFileDialog : CommonFileDialog
    {
        public CommonSaveFileDialog() { OverwritePrompt = true; }
        public bool CreatePrompt { get; set; }
        public bool OverwritePrompt { get; set; }

        protected override bool Show()
        {
            return ShowFileDialog(new Microsoft.Win32.SaveFileDialog { CreatePrompt = CreatePrompt, OverwritePrompt = OverwritePrompt });
        }
    }
}

namespace Microsoft.WindowsAPICodePack.Controls
{
    /// <summary>The namespace 029 imports; nothing of it is called, so it holds only this view of a folder.</summary>
    public class ExplorerBrowser : System.Windows.Controls.UserControl { }
}
