/*
 * A dialog for copying a WBS section. The constructor binds its two trees to view models supplied
 * by the main view model and registers the window to close itself when the messenger raises
 * WbsCopyElementSelectedComplete. Each copy button calls a copy method on the main view model,
 * then broadcasts LoadAssignmentDataToGrid.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using MvvmFoundation.Wpf;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for WBSCopy.xaml
    /// </summary>
    /// 
    public partial class WBSCopy : Window
    {
        #region Private Members

        private EMViewerViewModel.ViewModel.MainWindowViewModel myMvm;
        private Messenger myMsg;
        private Guid sourceCOId;
        private Action closeWbsCopy;
        #endregion

        #region Constructor

        public WBSCopy(Messenger msg, EMViewerViewModel.ViewModel.MainWindowViewModel Mvm, Guid COId, Window owner)
        {
            InitializeComponent();
            myMsg = msg;
            myMvm = Mvm;
            sourceCOId = COId;
            // The delegate is held in a field so the registered callback stays referenced for as
            // long as the window lives.
            closeWbsCopy = CloseWbsCopyDialog;
            // msg must not be null, because Register is called on it directly.
            myMsg.Register("WbsCopyElementSelectedComplete", closeWbsCopy);
            myTreeCopy.DataContext = myMvm.GetWbsVMforWbsCopy();
            myCOTree.DataContext = myMvm.GetPbsVMForWbsCopy();
            Owner = owner;
        }

        #endregion


        #region Public Methods

        internal void CloseWbsCopyDialog()
        {
            Close();
        }


        #endregion

        #region Private Methods

        private void UserCancel(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void CopyWbsBtnClick(object sender, RoutedEventArgs e)
        {
            myMvm.CopyWBSSectionNoKids();
            // This is sent after the copy returns, so colleagues that handle it run against the
            // already-copied state.
            myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
        }
        private void CopyKidsWbsBtnClick(object sender, RoutedEventArgs e)
        {
            myMvm.CopyWBSSection();
            myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
        }

        #endregion

    }
}
