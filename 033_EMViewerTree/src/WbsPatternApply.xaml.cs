/*
 * Code-behind for a WBS tree panel in the pattern-apply dialog, whose item labels accept dropped
 * text and pass it with the target element's id to the view model's PatternApply. The messenger
 * and view model are set after construction and must be in place before drag events arrive. While
 * a drag is over a label, that label is enlarged, and its saved size is put back on leave or drop.
 */
using EMViewerViewModel.ViewModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Text;
using MvvmFoundation.Wpf;

namespace EMViewerTree
{
	/// <summary>
	/// Interaction logic for WbsPatternApply.xaml
	/// </summary>
	public partial class WbsPatternApply : UserControl		
	{
		double origFontSize;

		Messenger myMsg;
		MainWindowViewModel myMVM;

		public WbsPatternApply()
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
				// The unchanged size is still saved, so the leave handler has a matching value to
				// restore.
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
			TextBlock tb = sender as TextBlock;
			if (tb != null)
			{
				string strsource = e.Data.GetData(DataFormats.Text).ToString();
				tb.FontSize = this.origFontSize;
				WbsElementViewModel vm = tb.DataContext as WbsElementViewModel;
				if (vm != null) 
				{
					// The payload is the target id, the separator ~!~, then the dragged text; for
					// target 42 and text "7" it is "42~!~7".
					StringBuilder sb = new StringBuilder();
					sb.Append(vm.UniqueId.ToString()); // dropped node id
					sb.Append("~!~");
					sb.Append(strsource); // dropped text - wbs pbs id and action <> # wbs pbs id and action ...
					
					if ( myMVM != null )
                    {
						myMVM.PatternApply(sb.ToString());
					}
				}
			}
			// The grid reload is requested after every drop, whether or not a pattern was applied.
			e.Handled = true;
			myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
		}

		private void TreeViewItem_RequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
		{
		}

		private void TextBlock_TouchUp(object sender, TouchEventArgs e)
		{
			myMVM.DisplayMessage("PatternApply OnTouchUp");
		}
	}
}
