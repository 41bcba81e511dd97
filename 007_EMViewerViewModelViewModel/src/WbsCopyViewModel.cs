using System;
using MvvmFoundation.Wpf;

namespace EMViewerViewModel.ViewModel
{
    /// <summary>
    /// The choices of the WBS copy dialog: source and target cost objects and the first target
    /// WBS element, with their paths for display.
    /// </summary>
    public class WbsCopyViewModel : ObservableObject
    {
        public Guid SelectedPbsSourceId { get; set; }
        public Guid SelectedPbsTargetId { get; set; }
        public Guid SelectedWbsTargetId { get; set; }

        private string pbsSourcePath, pbsTargetPath, wbsTargetPath;
        public string SelectedPbsSourcePath { get { return pbsSourcePath; } set { pbsSourcePath = value; RaisePropertyChanged("SelectedPbsSourcePath"); } }
        public string SelectedPbsTargetPath { get { return pbsTargetPath; } set { pbsTargetPath = value; RaisePropertyChanged("SelectedPbsTargetPath"); } }
        public string SelectedWbsTargetPath { get { return wbsTargetPath; } set { wbsTargetPath = value; RaisePropertyChanged("SelectedWbsTargetPath"); } }
    }
}
