using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using EMViewerViewModel.ViewModel;

namespace EMViewerTree
{
    public partial class SavePattern : Window
    {
        /// <summary>
        /// Read by the caller after the window closes; empty when the user cancelled.
        /// </summary>
        public string PatternName { get; set; }
        public bool UserCancelled { get; set; }
        
        /// <summary>
        /// Controls enabled state of the OK button.
        /// </summary>
        /// <param name="owner"></param>
        public SavePattern(Window owner)
        {
            InitializeComponent();

            // OK button must be set to 'false' for initialization.
            // OK button will enable when the user adds text to the textbox.
            // User cannot click OK unless text has been provided.
            SavePattern_OK.IsEnabled = false;
            SavePattern_Cancel.IsEnabled = true;      
            // Starts true so any close other than OK or Enter, including the title-bar close,
            // counts as a cancel.
            UserCancelled = true;
            Owner = owner;
        }

        /// <summary>
        /// Watches the text typed by the user in the textbox.
        /// The OK button is enabled only while the text is not empty.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Pattern_Name_TextChanged(object sender, TextChangedEventArgs e)
        {
            // Whitespace-only text still enables OK; Window_Closing rejects such names.
            if (string.IsNullOrEmpty(Pattern_Name.Text))
            {
                SavePattern_OK.IsEnabled = false;
                return;
            }

            SavePattern_OK.IsEnabled = true;
        }

        private void Pattern_Name_KeyUp(object sender, KeyEventArgs e)
        {
            // Enter confirms like OK even while OK is disabled, so the blank-name check in
            // Window_Closing is what stops an empty name.
            if (e.Key == Key.Return)
            {
                UserCancelled = false;
                Close();
            }
        }

        /// <summary>
        /// OK button setting 'UserCancelled' to false allows the calling class to finish 
        /// saving the pattern with the name entered by the user.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SavePattern_OK_Click(object sender, RoutedEventArgs e)
        {
            UserCancelled = false;
            Close();
        }

        /// <summary>
        /// Allows cancellation of the naming process.
        /// If user hit cancel, UserCancelled stays true leaving
        /// the pattern name blank.  
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SavePattern_Cancel_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void Window_Closed(object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// Copies textbox data to the PatternName variable; which is the value
        /// returned to the calling class.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Window_Closing(object sender, CancelEventArgs e)
        {
            if (UserCancelled == false)
            {
                // Disable closing of the window if the length of
                // pattern name is 0

                if (Pattern_Name.Text.Trim().Length == 0)
                {
                    // A blank or whitespace-only name vetoes the close and sets UserCancelled back
                    // to true, so a later close by other means counts as a cancel.
                    e.Cancel = true;
                    UserCancelled = true;
                }
                // The name is stored untrimmed.
                PatternName = Pattern_Name.Text;
            }
            else
                PatternName = string.Empty;
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            var patternNames = new System.Collections.Generic.List<string>();

            // Get pattern name list
            var vm = this.DataContext as MainWindowViewModel;
            if (vm != null)
                patternNames = vm.GetPatternNames();

            // Existing names are offered for picking; the box is editable, so a new name can also
            // be typed.
            Pattern_Name.ItemsSource = patternNames;
        }
    }
}
