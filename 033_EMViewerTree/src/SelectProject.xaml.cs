using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using EMViewerViewModel.ViewModel;

namespace EMViewerTree
{
    /// <summary>
    /// Interaction logic for SelectProject.xaml
    /// </summary>
    public partial class SelectProject : Window
    {
        #region Constructors

        public SelectProject(Window owner)
        {
            InitializeComponent();

            // Null until a row is picked; empty string once the user cancels or abandons a file
            // choice.
            SelectedProject = null;

            // The path box is read-only so only the Browse dialog can put a path in it.
            tpFilePath.IsReadOnly = true;

            if (owner != null)
            {
                Owner = owner;
            }
        }

        #endregion

        #region Public Properties
        public string SelectedProject { get; set; }

        #endregion

        #region Private Methods
        private void OnItemSelected(object sender, SelectionChangedEventArgs e)
        {
            var grid = (sender as DataGrid);

            int gridIndex = grid.SelectedIndex;

            // The selection is kept as the row index as text; with no row selected this is -1.
            SelectedProject = gridIndex.ToString();
            ((SelectProjectViewModel)this.DataContext).SetCurrentSelectedItem(gridIndex);
        }

        /// <summary>
        /// Closing keeps whatever SelectedProject holds; callers read it after the dialog closes.
        /// </summary>
        private void Open_Button_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void Close_Button_Click(object sender, RoutedEventArgs e)
        {
            // Clear the selection
            SelectedProject = string.Empty;
            this.Close();
        }

        private void Open_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
        }

        private void OnGridRowDoubleClick(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Let the user find a tpprj file
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btn_FindFile_Click(object sender, RoutedEventArgs e)
        {
            /* Reset the fields and ensure there are no changes in other places */
            string result = string.Empty;
            // Previous choices are cleared before the dialog opens, so a dismissed dialog leaves
            // nothing selected.
            this.SelectedProject = string.Empty;
            ((SelectProjectViewModel)DataContext).SetCurrentSelectedFile(string.Empty);

            /* Initialize the OpenFileDialog */
            Microsoft.Win32.OpenFileDialog openDialog = new Microsoft.Win32.OpenFileDialog();

            /* Set the openDialog filename vars */
            string projExt = "tpprj";
            // Default name and filter limit the dialog to tpprj files.
            openDialog.FileName = string.Format("{0}.{1}", "myProject", projExt);
            openDialog.DefaultExt = string.Format(".{0}", projExt);
            openDialog.Filter = string.Format("{0} |*.{1}", "TPPRJ (.tpprj)", projExt);
            // CheckFileExists makes the dialog refuse a name that does not exist, so a returned
            // path points to an existing file.
            openDialog.CheckFileExists = true;

            /* Init assittant variables */
            Nullable<bool> dialogResult = null;

            /* Display the dialog for the owner */
            dialogResult = openDialog.ShowDialog(this.Owner);

            /* Check for the condition result after opening the Dialog */
            if (dialogResult == true)
            {
                try
                {
                    /* Set a cursor */
                    this.Cursor = Cursors.Wait;

                    /* Add the chosen file */
                    result = openDialog.FileName;

                    // The box is unlocked around the write and locked again, keeping it read-only
                    // to the user.
                    tpFilePath.IsReadOnly = false;
                    tpFilePath.Text = result;
                    tpFilePath.IsReadOnly = true;

                    /* Set the ViewModel too */
                    ((SelectProjectViewModel)DataContext).SetCurrentSelectedFile(result);

                    /* Reset the cursor */
                    this.Cursor = Cursors.Arrow;
                }
                catch (Exception ex)
                {
                    // On failure the error text takes the place of the path so the user sees why.
                    tpFilePath.Text = ex.Message;
                    /* Reset the cursor */
                    this.Cursor = Cursors.Arrow;
                }
            }
            else
            {
                /* Clear the selection */
                this.SelectedProject = string.Empty;
                ((SelectProjectViewModel)DataContext).ClearCurrentSelectedProject();
            }
        }

        /// <summary>
        /// Load a tpprj file if one is selected from a fie dialog
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btn_OpenFile_Click(object sender, RoutedEventArgs e)
        {
            /* Simply close as there are no changes here */
            this.Close();
        }

        /// <summary>
        /// Cancel the operation and clear the selection
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btn_CancelOpen_Click(object sender, RoutedEventArgs e)
        {
            /* Clear the selected project */
            this.SelectedProject = string.Empty;
            ((SelectProjectViewModel)DataContext).ClearCurrentSelectedProject();
            // Both the local selection and the view model are cleared before closing, so the
            // caller sees a cancel.
            this.Close();
        }



        #endregion
    }
}
