/*
 * Shows one project tree and passes its buttons on: launching and path copying go to the view
 * model, and closing goes to the owning window, which removes this control by the Guid assigned in
 * the constructor.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using TrueViewerViewModels;
using TrueViewerViewModels.Interfaces;

namespace TrueViewerMain 
{
	/// <summary>
	/// Interaction logic for PbsTree.xaml
	/// </summary>
	public partial class PbsTree : UserControl, IPbsTree
	{
		PbsTreeViewModel myVM;
		IMainWindow myWnd;

		public Guid Id { get; private set; }

		public PbsTree (PbsTreeViewModel inVM, IMainWindow inWnd)
		{
			InitializeComponent ();
			this.myVM = inVM;
			this.myWnd = inWnd;
			this.Id = Guid.NewGuid ();
		}

		private void OnTreeMouseMove (object sender, MouseEventArgs e)
        {

        }

		void OnItemSelected (object sender, RoutedEventArgs e)
		{

		}

		private void OpenProjBtn_Click (object sender, RoutedEventArgs e)
		{
			this.myVM.LaunchTP ();
		}

		private void CloseProjBtn_Click (object sender, RoutedEventArgs e)
		{
			// The owner finds this control by its Id, which is why each instance gets a fresh Guid
			// when it is constructed.
			myWnd.RemoveChildPbsControl (Id);
		}

		private void CopyPath_Click (object sender, RoutedEventArgs e)
		{
			this.myVM.CopyPath ();
		}

		public void EnableLaunchTruePlanning (bool enable)
		{
			this.OpenProjBtn.IsEnabled = enable;
		}

	}
}
