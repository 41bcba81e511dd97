/*
 * A window that only loads its markup and sets its owner, so it stays tied to the calling window.
 */
using System.Windows;

namespace EMViewerTree
{
      /// <summary>
      /// Interaction logic for PatternApply.xaml.
      /// </summary>
      public partial class PatternApply : Window
      {
            public PatternApply(Window owner)
            {
                 InitializeComponent();
                  
                  Owner = owner;
            }
  
      }
}
