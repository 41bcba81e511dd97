/*
 * Declares three WPF user controls; each constructor only calls InitializeComponent to load the
 * control's XAML-defined content, and ProjectUC's Window_Loaded handler has an empty body.
 */
using System.Windows;
using System.Windows.Controls;

namespace EMViewerTree
{
	/// <summary>
	/// Interaction logic for ProjectUC.xaml
	/// </summary>
	public partial class ProjectUC : UserControl
	{
		public ProjectUC()
		{
			InitializeComponent();
		}

		private void Window_Loaded(object sender, RoutedEventArgs e)
		{
		}
	}

	public partial class ResultsUC : UserControl
	{
		public ResultsUC()
		{
			InitializeComponent();
		}
	}

	public partial class Tuc : UserControl
	{
		public Tuc()
		{
			InitializeComponent();
		}
	}
}
