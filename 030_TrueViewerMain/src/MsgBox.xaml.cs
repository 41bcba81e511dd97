/*
 * Modal window with a text box that the user can only read; SetMsg lifts the read-only flag just
 * long enough to append, so repeated calls add to the earlier text.
 */
using System.Windows;

namespace TrueViewerMain 
{
	/// <summary>
	/// Interaction logic for MsgBox.xaml
	/// </summary>
	public partial class MsgBox : Window
	{
		public MsgBox ()
		{
			InitializeComponent ();
			msgBox.IsReadOnly = true;
		}

		public void SetMsg (string inMsg)
		{
            msgBox.IsReadOnly = false;
			msgBox.AppendText (inMsg);
            msgBox.IsReadOnly = true;
		}

		private void OK_Click (object sender, RoutedEventArgs e)
		{
			this.Close ();
		}
	}
}
