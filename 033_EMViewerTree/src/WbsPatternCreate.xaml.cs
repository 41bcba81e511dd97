/*
 * Code-behind for a WBS tree used to build a pattern, where PBS elements dropped on its labels are
 * recorded against the target WBS element by the view model. ClearPattern, ShowCurrentPattern and
 * SavePattern forward directly to the view model set through SetMapperViewModel, which must be
 * called before these methods or any drag event. A label is enlarged while a drag is over it and
 * restored on leave or drop.
 */
using EMViewerViewModel.ViewModel;
using MvvmFoundation.Wpf;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace EMViewerTree
{
	/// <summary>
	/// Interaction logic for WbsPatternCreate.xaml
	/// </summary>
	public partial class WbsPatternCreate : UserControl
	{
		double origFontSize;

		Messenger myMsg;
		MainWindowViewModel myMVM;

		public WbsPatternCreate()
		{
			this.InitializeComponent();

			myMsg = null;
			myMVM = null;
		}

		public void ClearPattern()
        {
			myMVM.PatternClear();
        }

		public void ShowCurrentPattern()
        {
			myMVM.ShowCurrentPattern();
        }

		public void SavePattern()
        {
			myMVM.SavePattern();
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
				// With drops blocked the size is still saved, so leaving restores the same value.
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
			// Only string data is accepted, and it is accepted as a link.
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
					// Sends "targetId~!~sourceText" to PatternPBSElementDropped; unlike the apply
					// panel, no grid reload is requested afterwards.
					StringBuilder sb = new StringBuilder();
					sb.Append(vm.UniqueId.ToString()); // dropped node id
					sb.Append("~!~");
					sb.Append(strsource); // dropped text - pbs id

					if ( myMVM != null )
                    {
						myMVM.PatternPBSElementDropped(sb.ToString());
                    }
				}
			}
			e.Handled = true;
		}

		/// <summary>
		/// Marking the request handled keeps the tree from scrolling to a selected or focused item.
		/// </summary>
		private void TreeViewItem_RequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
		{
			e.Handled = true;
		}
	}
}// namespace
