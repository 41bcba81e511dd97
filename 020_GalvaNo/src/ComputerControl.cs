/*
 * Builds a single-column, scrolling list of folder choices for a file page. The list holds an
 * optional current-folder entry, up to five folders drawn from recent projects stored on the
 * computer, and a Browse button. SetControlValues clears the table and rebuilds it in that fixed
 * order, so rows run heading, entries, then button; the constructor calls it and it can be called
 * again to refresh. Clicking an entry or Browse either sends a save-as message back with a folder
 * path, or, for the OPEN type, shows a file dialog in that folder and sends the chosen file back
 * as a computer place.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using TPDotNetDll;
using static TPDotNetDll.Utility;

namespace GalvaNo
{
    /// <summary>
    /// Computer control.
    /// </summary>
    public partial class ComputerControl : UserControl
    {
        /// <summary>
        /// Instantiates a new instance of the <see cref="ComputerControl"/> class.
        /// </summary>
        /// <param name="fileControlType">File control type.</param>
        public ComputerControl( Globals.FILECONTROL_TYPE fileControlType )
        {
            // The designer-created table and label must exist before SetControlValues fills them.
            InitializeComponent();

            // Initialize properties
            _fileControlType = fileControlType;

            // Set control values
            SetControlValues();
        }

        /// <summary>
        /// Gets or sets the type of the file control.
        /// </summary>
        /// <value>The type of the file control.</value>
        public Globals.FILECONTROL_TYPE FileControlType
        {
            get { return _fileControlType; }
            // Handlers read this field at click time, so save-as handling changes at once, but the
            // list is not rebuilt; call SetControlValues to build entries with the new type.
            set { _fileControlType = value; }
        }

        #region Methods
        /// <summary>
        /// Sets the control values of the computer control.
        /// </summary>
        public void SetControlValues()
        {
            // Controls and row styles are cleared together because every row added below brings
            // exactly one AutoSize row style, keeping the two collections in step.
            tableLayoutPanelRecentFolders.Controls.Clear();
            tableLayoutPanelRecentFolders.RowStyles.Clear();

            // Set Computer label
            labelComputer.Text = Globals.GetDisplayName( 25216U, "Computer" );
            // Replaces the designer font with the system menu font family at 16 points.
            this.labelComputer.Font = new Font( System.Drawing.SystemFonts.MenuFont.FontFamily, 16F, System.Drawing.FontStyle.Regular );
            this.labelComputer.ForeColor = System.Drawing.SystemColors.MenuHighlight;

            // The three calls add rows top to bottom, so their order is the on-screen order.
            AddCurrentFolder();

            AddRecentFolders();

            AddBrowseButton();

            TPDotNetDll.Utility.Image.AdjustPictureBoxSize( this.pictureBoxComputer, -1 );
        }
        #endregion Methods

        #region Private Methods
        /// <summary>
        /// Adds a heading, one entry for the directory of the open project and an empty spacer
        /// label, but only when HasCurrentFolder holds; otherwise nothing is added.
        /// </summary>
        private void AddCurrentFolder()
        {
            if( HasCurrentFolder() )
            {
                Label labelCurrentFolderHeading = new Label();
                labelCurrentFolderHeading.AutoSize = true;
                labelCurrentFolderHeading.Text = "Current Folder";
                labelCurrentFolderHeading.Font = new System.Drawing.Font( labelCurrentFolderHeading.Font.FontFamily, 12F );
                labelCurrentFolderHeading.Padding = new Padding( 3, 10, 3, 10 );

                this.tableLayoutPanelRecentFolders.RowStyles.Add( new RowStyle( SizeType.AutoSize ) );
                this.tableLayoutPanelRecentFolders.Controls.Add( labelCurrentFolderHeading );

                ComputerFolder computerFolder = new ComputerFolder( Globals.GetDirectoryNameLongPath( Globals.ProjectState.ProjectPath ), _fileControlType );

                // Special folders get the plain RecentFolderControl and other folders the detail
                // control; padding, docking and the click handler are identical, so only the class
                // differs.
                if( Globals.IsSpecialFolder( computerFolder.Path ) )
                {
                    RecentFolderControl currentFolderControl = new RecentFolderControl( computerFolder );
                    currentFolderControl.Padding = new Padding( 10, 3, 3, 0 );
                    currentFolderControl.controlClicked += new RecentFolderControl.ControlClickedHandler( currentFolderControl_controlClicked );
                    currentFolderControl.Dock = DockStyle.Fill;

                    this.tableLayoutPanelRecentFolders.RowStyles.Add( new RowStyle( SizeType.AutoSize ) );
                    this.tableLayoutPanelRecentFolders.Controls.Add( currentFolderControl );
                }
                else
                {
                    RecentFolderDetailControl currentFolderControl = new RecentFolderDetailControl( computerFolder );
                    currentFolderControl.Padding = new Padding( 10, 3, 3, 0 );
                    currentFolderControl.controlClicked += new RecentFolderDetailControl.ControlClickedHandler( currentFolderControl_controlClicked );
                    currentFolderControl.Dock = DockStyle.Fill;

                    this.tableLayoutPanelRecentFolders.RowStyles.Add( new RowStyle( SizeType.AutoSize ) );
                    this.tableLayoutPanelRecentFolders.Controls.Add( currentFolderControl );
                }

                // This empty label fills one AutoSize row as a gap before the Recent heading.
                Label label = new Label();
                this.tableLayoutPanelRecentFolders.RowStyles.Add( new RowStyle( SizeType.AutoSize ) );
                this.tableLayoutPanelRecentFolders.Controls.Add( label );
            }
        }

        /// <summary>
        /// In save-as mode the folder path goes straight back with no dialog. Otherwise the click
        /// acts only when the folder's type equals this control's type, and ShowDialog itself does
        /// nothing unless that type is OPEN.
        /// </summary>
        private void currentFolderControl_controlClicked(object sender, FolderEventArgs e)
        {
            // Check if the FILECONTROLTYPE of the control to ensure folder control and file controls match
            if (_fileControlType == Globals.FILECONTROL_TYPE.SAVEAS)
            {
                DotNetMessage.SendMessageBack( DotNetMessage.DOTNETMESSAGE_SAVEAS, 0, e.ComputerFolder.Path );
            }
            else
            {
                if (e.ComputerFolder.FileControlType == _fileControlType)
                {
                    ShowDialog(e.ComputerFolder.Path);
                }
            }
        }

        /// <summary>
        /// The heading is always added, even when GetRecentFolders returns an empty list; one entry
        /// then follows per folder, in the list's order.
        /// </summary>
        private void AddRecentFolders()
        {
            Label labelRecentFoldersHeading = new Label();
            labelRecentFoldersHeading.AutoSize = true;
            labelRecentFoldersHeading.Text = "Recent Folders";
            // The shown heading comes from GetDisplayName, with "Recent" as its fallback text.
            labelRecentFoldersHeading.Text = Globals.GetDisplayName( 26420U, "Recent" );
            labelRecentFoldersHeading.Font = new System.Drawing.Font( System.Drawing.SystemFonts.MenuFont.FontFamily, 12F );
            labelRecentFoldersHeading.Padding = new Padding( 3, 10, 3, 10 );

            this.tableLayoutPanelRecentFolders.RowStyles.Add( new RowStyle( SizeType.AutoSize ) );
            this.tableLayoutPanelRecentFolders.Controls.Add( labelRecentFoldersHeading );

            List<string> recentFolders = GetRecentFolders();
            foreach( string folder in recentFolders )
            {
                ComputerFolder computerFolder = new ComputerFolder( folder, _fileControlType );

                // Same split as for the current folder: special folders get the plain control,
                // others the detail control.
                if( Globals.IsSpecialFolder( computerFolder.Path ) )
                {
                    RecentFolderControl recentFolderControl = new RecentFolderControl( computerFolder );
                    recentFolderControl.Padding = new Padding( 10, 3, 3, 0 );
                    recentFolderControl.controlClicked += new RecentFolderControl.ControlClickedHandler( recentFolderControl_controlClicked );
                    recentFolderControl.Dock = DockStyle.Fill;

                    this.tableLayoutPanelRecentFolders.RowStyles.Add( new RowStyle( SizeType.AutoSize ) );
                    this.tableLayoutPanelRecentFolders.Controls.Add( recentFolderControl );
                }
                else
                {
                    RecentFolderDetailControl recentFolderControl = new RecentFolderDetailControl( computerFolder );
                    recentFolderControl.Padding = new Padding( 10, 3, 3, 0 );
                    recentFolderControl.controlClicked += new RecentFolderDetailControl.ControlClickedHandler( recentFolderControl_controlClicked );
                    recentFolderControl.Dock = DockStyle.Fill;

                    this.tableLayoutPanelRecentFolders.RowStyles.Add( new RowStyle( SizeType.AutoSize ) );
                    this.tableLayoutPanelRecentFolders.Controls.Add( recentFolderControl );
                }


            }
        }

        /// <summary>
        /// Same rules as currentFolderControl_controlClicked: save-as sends the path back, and
        /// other types open the dialog only on a matching type.
        /// </summary>
        private void recentFolderControl_controlClicked(object sender, FolderEventArgs e)
        {
            // Check if the FILECONTROLTYPE of the control to ensure folder control and file controls match
            if (_fileControlType == Globals.FILECONTROL_TYPE.SAVEAS)
            {
                DotNetMessage.SendMessageBack( DotNetMessage.DOTNETMESSAGE_SAVEAS, 0, e.ComputerFolder.Path );
            }
            else
            {
                if (e.ComputerFolder.FileControlType == _fileControlType)
                {
                    ShowDialog(e.ComputerFolder.Path);
                }
            }
        }

        /// <summary>
        /// Added last, so the button always sits below every folder entry.
        /// </summary>
        private void AddBrowseButton()
        {
            SquareButtonControl browseButton = new SquareButtonControl();
            browseButton.SetControlValues(Properties.Resources.folder_32x32, Globals.GetDisplayName(26439U, "Browse"));
            browseButton.Padding = new Padding( 3, 3, 3, 3 );
            browseButton.controlClicked += new SquareButtonControl.ControlClickedHandler(browseButton_controlClicked);

            this.tableLayoutPanelRecentFolders.RowStyles.Add( new RowStyle( SizeType.AutoSize ) );
            this.tableLayoutPanelRecentFolders.Controls.Add( browseButton );
        }

		/// <summary>
        /// Gets the recent folders.
        /// </summary>
        /// <returns>List of recent folders.</returns>
        private List<string> GetRecentFolders()
        {
            // Walks recent projects in the order they are returned. It keeps only valid places of
            // type COMPUTER and reduces each to its directory. For example, projects at A\x, A\y
            // and B\z give [A, B], because the second A is skipped as a duplicate.
            List<string> folders = new List<string>();

            // Get recent projects to double check for locat folders
            foreach( string path in Globals.GetRecentProjects() )
            {
                Place place = new Place( path );

                // Invalid places and places of any other type are skipped and do not count toward
                // the limit.
                if( place.IsValid() )
                {
                    if( place.Type == Globals.PLACE_TYPE.COMPUTER )
                    {
                        string folder = Globals.GetDirectoryNameLongPath( place.Path );

                        if( !folders.Contains( folder ) )
                        {
                            folders.Add( folder );
                        }

                        // The check follows the add, so the list holds at most five distinct
                        // folders, and the break stops reading further projects once five are
                        // found.
                        if( folders.Count == 5 )
                        {
                            break;
                        }
                    }
                }
            }

            // Returns an empty list when no recent project is a valid computer place.
            return folders;
        }

        /// <summary>
        /// Acts only for the OPEN type; for any other type the call returns without showing
        /// anything.
        /// </summary>
        private void ShowDialog(string path)
        {
            // OPEN
            if( _fileControlType == Globals.FILECONTROL_TYPE.OPEN )
            {
                OpenFileDialog openFileDialog = new OpenFileDialog();
                openFileDialog.Multiselect = false;
                openFileDialog.InitialDirectory = path;
                openFileDialog.Filter = "TruePlanning Project Files (*.tpprj)|*.tpprj|TruePlanning Template Files (*.tpprt)|*.tpprt|Microsoft Excel Files (*.xls,*.xlsx,*.xlsm)|*.xls;*.xlsx;*.xlsm|All Files (*.*)|*.*";
                // FilterIndex is 1-based, so 1 preselects the project-file filter, the first pair
                // in Filter.
                openFileDialog.FilterIndex = 1;

                // Cancelling sends nothing back.
                if( openFileDialog.ShowDialog() == DialogResult.OK )
                {
                    // The chosen file is turned into a computer place string, and a Place built
                    // from it is sent with the OPEN message.
                    Place place = new Place( Globals.ConstructComputerPlaceString( openFileDialog.FileName ) );
                    DotNetMessage.SendMessageBack( DotNetMessage.DOTNETMESSAGE_OPEN, 0, place );
                }
            }
        }

        /// <summary>
        /// In save-as mode an empty path is sent back and no dialog opens. Otherwise the dialog
        /// starts in the user's Documents folder, or in the open project's directory when there is
        /// a current folder.
        /// </summary>
        private void browseButton_controlClicked(object sender, EventArgs e)
        {
            // Check if the FILECONTROLTYPE of the control to ensure save control and open controls match
            if (_fileControlType == Globals.FILECONTROL_TYPE.SAVEAS)
            {
                DotNetMessage.SendMessageBack( DotNetMessage.DOTNETMESSAGE_SAVEAS, 0, "" );
                return;
            }
            string path = Environment.GetFolderPath( Environment.SpecialFolder.Personal );
            if( HasCurrentFolder() )
                path = Globals.GetDirectoryNameLongPath( Globals.ProjectState.ProjectPath );
            ShowDialog( path );
        }

        /// <summary>
        /// True only for a project state that exists, was not loaded from a database, is opened and
        /// saved, and has a non-empty path; a new unsaved project therefore has no current folder.
        /// </summary>
        private bool HasCurrentFolder()
        {
            // The null test comes first because the next condition reads properties of
            // ProjectState.
            if (Globals.ProjectState == null)
                return false;

            if (Globals.ProjectState.IsFromDB == false && Globals.ProjectState.IsOpened && Globals.ProjectState.IsSaved && !string.IsNullOrEmpty(Globals.ProjectState.ProjectPath))
                return true;

            return false;
        }
        #endregion Private Methods
       
        #region Fields
        /// <summary>
        /// Set by the constructor and the property; passed to each ComputerFolder when entries are
        /// built, and read by every click handler.
        /// </summary>
        private Globals.FILECONTROL_TYPE _fileControlType;
        #endregion Fields
    }
}
