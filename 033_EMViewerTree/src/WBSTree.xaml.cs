/*
 * Code-behind for a WPF tree of WBS elements that reports selections and accepts dropped text on
 * its item labels. A Messenger and a MainWindowViewModel are passed in after construction through
 * SetMessenger and SetMapperViewModel, and the handlers use both, so these must be set before
 * selection or drag events arrive. During a drag, the label under the pointer is enlarged and its
 * old size is kept in origFontSize until leave or drop puts it back.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using EMViewerViewModel.ViewModel;
using MvvmFoundation.Wpf;
using System.Windows.Threading;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for WBSTree.xaml
    /// </summary>
    public partial class WBSTree : UserControl
    {
        /// <summary>
        /// Font size of the label most recently entered by a drag, shared by all labels and
        /// restored on leave or drop.
        /// </summary>
        private double origFontSize;

        private Messenger myMsg;
        MainWindowViewModel myMVM;

        public WBSTree()
        {
            this.InitializeComponent();

            myMsg = null;
            myMVM = null;
        }


        public void SetMessenger(Messenger msg)
        {
            this.myMsg = msg;
        }

        public void SetMapperViewModel(MainWindowViewModel mvm)
        {
            this.myMVM = mvm;
        }

        private void OnItemSelected(object sender, RoutedEventArgs e)
        {
            // OriginalSource is cast straight to TreeViewItem, and only items bound to a
            // WbsElementViewModel send their UniqueId to listeners of WbsTreeItemSelected.
            WbsElementViewModel vm = (((TreeViewItem)e.OriginalSource)).DataContext as WbsElementViewModel;  
            if (vm != null)
			{
				myMsg.NotifyColleagues("WbsTreeItemSelected", vm.UniqueId);
			}
        }

        private void OnTreeMouseMove(object sender, MouseEventArgs e)
        {
            if (sender is TextBlock)
            {
            }
        }

        private void OnTBDragEnter(object sender, DragEventArgs e)
        {
            // below code disables dragging and dropping if we are running another command.
            if (!myMVM.CanRunPerformDrop())
            {
                // The unchanged size is still recorded, so the leave handler restores this label's
                // own value and not one from an earlier label.
                TextBlock skipped = sender as TextBlock;
                if (skipped != null)
                    this.origFontSize = skipped.FontSize;
                return;
            }

            TextBlock tb = sender as TextBlock;
            if (tb != null) 
            {
                WbsElementViewModel dest = tb.DataContext as WbsElementViewModel;
                this.origFontSize = tb.FontSize;
                tb.FontSize = 16;
                if (e.Data.GetDataPresent(DataFormats.StringFormat))
                {
                    string strparent = (string)e.Data.GetData(DataFormats.StringFormat);
                }
            }
        }

        private void OnTBDragOver(object sender, DragEventArgs e)
        {
            // A drag without string data shows the no-drop effect, and string data is accepted as
            // a link.
            e.Effects = DragDropEffects.None;

			if (e.Data.GetDataPresent(DataFormats.StringFormat))
			{
				e.Effects = DragDropEffects.Link;
			}
        }

        private void OnTBDragLeave(object sender, DragEventArgs e)
        {
            TextBlock tb = sender as TextBlock;
            if (tb != null)
                tb.FontSize = this.origFontSize;
        }

        private void OnTBDragDrop(object sender, DragEventArgs e)
        {
			try
			{
				myMVM.LogMessage("WbsTree.OnTPDragDrop - Start", "Verbose");
				TextBlock tb = sender as TextBlock;
				if (tb != null)
				{
					string strsource = e.Data.GetData(DataFormats.Text).ToString();
					myMVM.LogMessage(string.Format("WbsTree.OnTPDragDrop - sourceID: {0}", strsource), "Verbose");
					tb.FontSize = this.origFontSize;
					WbsElementViewModel vm = tb.DataContext as WbsElementViewModel;
					if (vm != null)
					{
						// The parameter combines the target's UniqueId with the dragged text and
						// is passed to ActivityDroppedMethod.
						string para = myMVM.ConstructPatternApplyParaString(vm.UniqueId.ToString(), strsource);
						if (myMVM != null)
						{
							myMVM.LogMessage(string.Format("WbsTree.OnTPDragDrop calling ActivityDropped Method with parameter: {0}", para), "Verbose");
							myMVM.ActivityDroppedMethod(para);
						}
					}
				}
				// The grid reload is requested even when the drop did not land on a WBS element,
				// and any exception is logged at Brief level and shown to the user.
				e.Handled = true;
				myMVM.LogMessage("WbsTree.OnTPDragDrop - Calling LoadAssignmentDataToGrid", "Verbose");
				myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
				myMVM.LogMessage("WbsTree.OnTPDragDrop - Complete", "Verbose");
			}
			catch(Exception ex)
			{
				myMVM.LogMessage(ex.ToString(), "Brief");
				myMVM.DisplayMessage(string.Format("Error performing Assignment: {0}", ex.ToString()));
			}

        }

        /// <summary>
        /// Handling the request stops the tree from scrolling an item into view when it is selected
        /// or focused.
        /// </summary>
        private void TreeViewItem_RequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
        {
            e.Handled = true;
        }

		private void wbstreeScrollviewer_DragOver(object sender, DragEventArgs e)
		{
			ScrollUp();
		}
		/// <summary>
		/// Scrolls during a drag: within 100 units of the top edge the offset moves up by 5, and
		/// within 100 of the bottom it moves down by 5. For example, in a viewer 400 high with the
		/// pointer at Y 350, botOffset is 50, so the view scrolls down.
		/// </summary>
		private void ScrollUp()
		{
			Point point = MouseUtilities.GetMousePosition(this);
			Rect wbstreebox = new Rect(wbstreeScrollviewer.RenderSize);
			if (wbstreebox.Contains(point))
			{
				Double topOffset = point.Y - wbstreebox.Top;
				Double botOffset = wbstreebox.Bottom - point.Y;
				if (topOffset < 100) wbstreeScrollviewer.ScrollToVerticalOffset(wbstreeScrollviewer.VerticalOffset - 5);
				else if (botOffset < 100) wbstreeScrollviewer.ScrollToVerticalOffset(wbstreeScrollviewer.VerticalOffset + 5);
			}
		}

		private void applyPattern_Click(object sender, RoutedEventArgs e)
		{
			// Both child controls of the modal dialog get the same messenger and view model; the
			// pattern panel shows wbsVM and the PBS tree shows what GetPbsVMForWbsCopy returns.
			PatternApplyNew newPattern = new PatternApplyNew(Application.Current.MainWindow);
			newPattern.myWBSPatternApply.SetMapperViewModel(this.myMVM);
			newPattern.myWBSPatternApply.SetMessenger(this.myMsg);
			newPattern.myWBSPatternApply.SetMapperViewModel(this.myMVM);
			newPattern.myWBSPatternApply.DataContext = myMVM.wbsVM;

			newPattern.myPBSTree.SetMapperViewModel(this.myMVM);
			newPattern.myPBSTree.SetMessenger(this.myMsg);
			newPattern.myPBSTree.DataContext = myMVM.GetPbsVMForWbsCopy();
			newPattern.DataContext = myMVM;

			newPattern.SetMessenger(this.myMsg);
			newPattern.ShowDialog();
		}
	}
}
