/*
 * A window whose three buttons clear, show or save a pattern by calling the matching method on the
 * myTreeCopy element, which does all the work.
 */
using System.Windows;

namespace EMViewerTree
{
      /// <summary>
      /// Interaction logic for PatternCreate.xaml
      /// </summary>
      public partial class PatternCreate : Window
      {
            public PatternCreate(Window owner)
            {
                 InitializeComponent();
              
                  // Setting Owner keeps this window tied to the caller's window.
                  Owner = owner;
            }

            private void ClearPattern_Click(object sender, RoutedEventArgs e)
            {
                  myTreeCopy.ClearPattern();
            }

            private void ShowCurrentPattern_Click(object sender, RoutedEventArgs e)
            {
                  myTreeCopy.ShowCurrentPattern();
            }

            private void SavePattern_Click(object sender, RoutedEventArgs e)
            {
                  myTreeCopy.SavePattern();
            }
      }
}
