/*
 * A dialog that fills a pattern list from the MainWindowViewModel in its DataContext and passes
 * the chosen name to that view model. On Apply it asks the view model to apply the pattern, then
 * sends a LoadAssignmentDataToGrid message. SetMessenger must be called before Apply is clicked,
 * because the click handler uses the stored messenger.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using EMViewerViewModel.ViewModel;
using MvvmFoundation.Wpf;

namespace EMViewerTree
{
     /// <summary>
     /// Interaction logic for PatternApplyNew.xaml
     /// </summary>
     public partial class PatternApplyNew : Window
     {
          private Messenger _myMsg;

          public PatternApplyNew(Window owner)
          {
               InitializeComponent();

               Owner = owner;
          }

          public void SetMessenger(Messenger msg)
          {
               _myMsg = msg;
          }

          private void Window_Loaded(object sender, RoutedEventArgs e)
          {
                var patternNames = new List<string>();
                var vm = this.DataContext as MainWindowViewModel;
                if (vm != null)
                    patternNames = vm.GetPatternNames();

                // With no view model the list stays empty and nothing is preselected.
                Pattern_Name.ItemsSource = patternNames;
                if (patternNames.Count > 0)
                   Pattern_Name.SelectedIndex = 0;
            }

           private void Pattern_Name_SelectionChanged(object sender, SelectionChangedEventArgs e)
            {
                var vm = this.DataContext as MainWindowViewModel;
                if (vm != null)
                   vm.SetSelectedPattern(Pattern_Name.SelectedValue.ToString());

           }
           
           private void ApplyPattern_Click(object sender, RoutedEventArgs e)
            {
                var vm = this.DataContext as MainWindowViewModel;
                if (vm != null)
                { 
                    vm.ApplyPatternNewClicked();   
                    // The message is sent after the view model has applied the pattern, so
                    // listeners reload data that already includes it.
                    _myMsg.NotifyColleagues("LoadAssignmentDataToGrid");
                }
            }
     }
}
