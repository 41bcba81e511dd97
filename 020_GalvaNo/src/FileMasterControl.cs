/*
 * Builds the left-hand file menu of a backstage-style view and swaps the right-hand panel to match
 * whichever item is chosen. The constructor runs Initialize, which gives each label its type and
 * caption, applies fonts, enables or hides items from Globals.ProjectState, and then calls
 * SwitchControl for the requested type. SwitchControl empties the content panel and either shows a
 * cached child control (New, Open, Save As) or sends a DotNetMessage back to the host for the
 * other actions. Label clicks, the cancel picture and the Enter and Esc key methods all feed into
 * this same routing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GalvaNo
{
    public partial class FileMasterControl : UserControl
    {
        #region Members
        /// <summary>
        /// Compared against the requested type at the start of SwitchControl to skip redundant
        /// switches; SetControlValues resets it to UNKNOWN.
        /// </summary>
        private Globals.FILECONTROL_TYPE _currentSelectedType;
        private MasterControl _masterControl;

        /// <summary>
        /// Created lazily on first use and kept for reuse. Controls.Clear in SwitchControl detaches
        /// these panels without disposing them, so the Dispose override disposes them explicitly.
        /// </summary>
        private NewMasterControl _newMasterControl;
        private OpenControl _openControl;
        private SaveAsControl _saveAsControl;
        #endregion Members

        #region Constructor
        /// <summary>
        /// masterControl must be stored before any later switch to NEW, because NewMasterControl is
        /// constructed with it.
        /// </summary>
        public FileMasterControl(MasterControl masterControl, Globals.FILECONTROL_TYPE fileControlType)
        {
            InitializeComponent();

            _masterControl = masterControl;
            this.Initialize(fileControlType);
        }
        #endregion Constructor

        /// <summary>
        /// 改Font設置的時候，這邊要有對應設置.
        /// </summary>
        private void SetControlFonts()
        {
            this.fileLabelNew.Font = SystemFonts.MenuFont;
            this.fileLabelOpen.Font = SystemFonts.MenuFont;
            this.fileLabelSave.Font = SystemFonts.MenuFont;
            this.fileLabelSaveAs.Font = SystemFonts.MenuFont;
            this.fileLabelImport.Font = SystemFonts.MenuFont;
            this.fileLabelExport.Font = SystemFonts.MenuFont;
            this.fileLabelPrint.Font = SystemFonts.MenuFont;
            this.fileLabelSharing.Font = SystemFonts.MenuFont;
            this.fileLabelClose.Font = SystemFonts.MenuFont;
            this.fileLabelAccount.Font = SystemFonts.MenuFont;
            this.fileLabelOptions.Font = SystemFonts.MenuFont;
        }

        /// <summary>
        /// 在畫面初始化有關的程式碼都要放在這裡面(不能放到接收到.NET Viewer Message的地方，那只會造成第一次開PRICE Template畫面慢)
        /// </summary>
        private void SetControlValues()
        {
            // Runs before SwitchControl in Initialize, so the first requested type never matches
            // this reset value and the switch is not skipped. The label types set here are what
            // HighlightSelectedItem and the click handlers read back.
            _currentSelectedType = Globals.FILECONTROL_TYPE.UNKNOWN;
            this.fileLabelNew.SetFileControlType(Globals.FILECONTROL_TYPE.NEW, Globals.GetDisplayName(26313u, "New"));
            this.fileLabelOpen.SetFileControlType(Globals.FILECONTROL_TYPE.OPEN, Globals.GetDisplayName(26308u, "Open"));
            this.fileLabelSave.SetFileControlType(Globals.FILECONTROL_TYPE.SAVE, Globals.GetDisplayName(25218u, "Save"));
            this.fileLabelSaveAs.SetFileControlType(Globals.FILECONTROL_TYPE.SAVEAS, Globals.GetDisplayName(26309u, "Save As"));
            this.fileLabelImport.SetFileControlType(Globals.FILECONTROL_TYPE.IMPORT, Globals.GetDisplayName(26310u, "Import"));
            this.fileLabelExport.SetFileControlType(Globals.FILECONTROL_TYPE.EXPORT, Globals.GetDisplayName(26961u, "Export"));
            this.fileLabelPrint.SetFileControlType(Globals.FILECONTROL_TYPE.PRINT, Globals.GetDisplayName(25266u, "Print"));
            this.fileLabelSharing.SetFileControlType(Globals.FILECONTROL_TYPE.SHARING, Globals.GetDisplayName(25228u, "Share"));
            this.fileLabelClose.SetFileControlType(Globals.FILECONTROL_TYPE.CLOSE, Globals.GetDisplayName(25217u, "Close"));
            this.fileLabelAccount.SetFileControlType(Globals.FILECONTROL_TYPE.ACCOUNT, Globals.GetDisplayName(26311u, "Account"));
            this.fileLabelOptions.SetFileControlType(Globals.FILECONTROL_TYPE.OPTIONS, Globals.GetDisplayName(25223u, "Options"));

            this.panelFileMenu.BackColor = Globals.BlueBackgroudColor;
            this.panelSeparator1.BackColor = Globals.SeparatorColor;
            // Called with the pictureBoxCancel instance built by InitializeComponent, so
            // SetControlValues must run after it.
            TPDotNetDll.Utility.Image.AdjustPictureBoxSize(this.pictureBoxCancel, -1);
        }

        /// <summary>
        /// Returns without changing anything while there is no project state, leaving the designer
        /// defaults in place.
        /// </summary>
        public void EnableDisableControls()
        {
            if (Globals.ProjectState == null)
            {
                return;
            }

            // Row 8 holds the Sharing label and row 12 the Account label. Setting their heights to
            // 0 collapses the rows, so the items below move up instead of leaving a gap.
            if (Globals.AllowDBConnections)
            {
                this.tableLayoutPanelFileMenu.RowStyles[8].Height = 48;
                this.fileLabelSharing.Visible = true;
                this.tableLayoutPanelFileMenu.RowStyles[12].Height = 48;
                this.fileLabelAccount.Visible = true;
            }
            else
            {
                this.tableLayoutPanelFileMenu.RowStyles[8].Height = 0;
                this.fileLabelSharing.Visible = false;
                this.tableLayoutPanelFileMenu.RowStyles[12].Height = 0;
                this.fileLabelAccount.Visible = false;
            }

            // With a project open, file actions are enabled, and Sharing also requires IsFromDB.
            // With no project open, every action except New, Open, Account and Options is
            // disabled.
            if (Globals.ProjectState.IsOpened)
            {
                this.fileLabelSave.Enabled = true;
                this.fileLabelSaveAs.Enabled = true;
                this.fileLabelImport.Enabled = true;
                this.fileLabelExport.Enabled = true;
                this.fileLabelPrint.Enabled = true;

                if (Globals.ProjectState.IsFromDB)
                {
                    this.fileLabelSharing.Enabled = true;
                }
                else
                {
                    this.fileLabelSharing.Enabled = false;
                }

                this.fileLabelClose.Enabled = true;
                this.fileLabelSave.Enabled = true;
            }
            else
            {
                this.fileLabelSave.Enabled = false;
                this.fileLabelSaveAs.Enabled = false;
                this.fileLabelImport.Enabled = false;
                this.fileLabelExport.Enabled = false;
                this.fileLabelPrint.Enabled = false;
                this.fileLabelSharing.Enabled = false;
                this.fileLabelClose.Enabled = false;
                this.fileLabelSave.Enabled = false;
            }
        }

        /// <summary>
        /// The order matters. Labels need their types before SwitchControl highlights one, and
        /// enable states are set before the first child panel is shown.
        /// </summary>
        public void Initialize(Globals.FILECONTROL_TYPE fileControlType)
        {
            this.SetControlValues();
            this.SetControlFonts();

            this.EnableDisableControls();

            this.SwitchControl(fileControlType);
        }

        /// <summary>
        /// 根據select來改變
        /// </summary>
        /// <param name="controlType"></param>
        public void SwitchControl(Globals.FILECONTROL_TYPE controlType)
        {
            // An identical request returns before drawing is suspended, so the panel is left
            // untouched.
            if(_currentSelectedType == controlType)
            {
                return;
            }

            Globals.SuspendDrawing(panelFileMasterControl);

            // Values outside the enum return before the panel is cleared or the highlight changes.
            if (Enum.IsDefined(typeof(Globals.FILECONTROL_TYPE), controlType))
            {
                // Clearing happens for every defined type. For types handled only by a host
                // message, the content panel is therefore left empty.
                panelFileMasterControl.Controls.Clear();
            }
            else
            {
                return;
            }
            
            this.HighlightSelectedItem(controlType);

            switch (controlType)
            {
                case Globals.FILECONTROL_TYPE.NEW:
                    if (_newMasterControl == null)
                    {
                        _newMasterControl = new NewMasterControl(_masterControl);
                    }
                    _newMasterControl.Dock = DockStyle.Fill;
                    panelFileMasterControl.Controls.Add(_newMasterControl);
                    break;
                case Globals.FILECONTROL_TYPE.OPEN:
                    if (_openControl == null)
                    {
                        _openControl = new OpenControl();
                    }
                    _openControl.Dock = DockStyle.Fill;
                    panelFileMasterControl.Controls.Add(_openControl);
                    break;
                // An already-saved project is saved in place through the host. Otherwise Save
                // falls through to the same Save As panel that the Save As item shows.
                case Globals.FILECONTROL_TYPE.SAVE:
                    if (Globals.ProjectState.IsSaved)
                    {
                        DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_SAVE, 0, null);
                    }
                    else
                    {
                        this.AddSaveAsControl();
                    }
                    break;
                case Globals.FILECONTROL_TYPE.SAVEAS:
                    this.AddSaveAsControl();
                    break;
                case Globals.FILECONTROL_TYPE.IMPORT:
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_IMPORT, 0, null);
                    break;
                case Globals.FILECONTROL_TYPE.EXPORT:
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_EXPORT, 0, null);
                    break;
                case Globals.FILECONTROL_TYPE.PRINT:
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_PRINT, 0, null);
                    break;
                case Globals.FILECONTROL_TYPE.SHARING:
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_SHARING, 0, null);
                    break;
                case Globals.FILECONTROL_TYPE.CLOSE:
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_CLOSE, 0, null);
                    break;
                case Globals.FILECONTROL_TYPE.ACCOUNT:
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_ACCOUNT, 0, null);
                    break;
                case Globals.FILECONTROL_TYPE.OPTIONS:
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_OPTIONS, 0, null);
                    break;
                case Globals.FILECONTROL_TYPE.EXIT:
                    DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_EXIT, 0, null);
                    break;
            }

            // Drawing resumes only after the new child is added, so the clear and add appear as a
            // single repaint.
            Globals.ResumeDrawing(panelFileMasterControl);
        }

        /// <summary>
        /// Returns a value only when the first child is exactly a NewMasterControl. The GetType
        /// comparison means a subclass would not match. In any other state it returns null, so
        /// callers must check.
        /// </summary>
        public NewMasterControl GetNewMasterControl()
        {
            if(panelFileMasterControl.Controls.Count == 0 || panelFileMasterControl.Controls[0].GetType() != typeof(NewMasterControl))
            {
                return null;
            }
            else
            {
                return (NewMasterControl)panelFileMasterControl.Controls[0];
            }
        }

        /// <summary>
        /// Shared by the Save and Save As paths so that both show the same cached instance.
        /// </summary>
        private void AddSaveAsControl()
        {
            if (_saveAsControl == null)
            {
                _saveAsControl = new SaveAsControl();
            }
            _saveAsControl.Dock = DockStyle.Fill;
            panelFileMasterControl.Controls.Add(_saveAsControl);
        }

        /// <summary>
        /// Enter is forwarded only when the New panel is showing. With any other panel, or none,
        /// the key is ignored here.
        /// </summary>
        public void EnterKeyPressed()
        {
            if(panelFileMasterControl.Controls.Count > 0)
            {
                Control control = panelFileMasterControl.Controls[0];
                
                if(control.GetType() == typeof(NewMasterControl))
                {
                    ((NewMasterControl)control).EnterKeyPressed();
                }
            }
        }

        /// <summary>
        /// When the view was opened from the file menu, or the start screen is turned off, the host
        /// is told to cancel. Otherwise control returns to the start screen with type UNKNOWN.
        /// </summary>
        public void EscKeyPressed()
        {
            if (Globals.ProjectState.IsFromFileMenu || !Globals.GetShowStartScreenFlag())
            {
                DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_CANCEL, 0, null);
            }
            else
            {
                _masterControl.MaserControlChanged(typeof(StartMasterControl), Globals.FILECONTROL_TYPE.UNKNOWN);
            }
        }

        #region Events
        /// <summary>
        /// Same decision as EscKeyPressed, except that returning to the start screen passes OPEN
        /// instead of UNKNOWN.
        /// </summary>
        private void pictureBoxCancel_Click(object sender, EventArgs e)
        {
            if (Globals.ProjectState.IsFromFileMenu || !Globals.GetShowStartScreenFlag())
            {
                DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_CANCEL, 0, null);
            }
            else
            {
                _masterControl.MaserControlChanged(typeof(StartMasterControl), Globals.FILECONTROL_TYPE.OPEN);
            }
        }

        private void fileLabelNew_Click(object sender, EventArgs e)
        {
            // Every label handler routes through the type stored on the sender, not a hard-coded
            // value. A label set to the wrong type in SetControlValues would therefore open the
            // wrong panel.
            FileLabel fileLabel = (FileLabel)sender;
            this.SwitchControl(fileLabel.GetFileControlType());
        }

        private void fileLabelOpen_Click(object sender, EventArgs e)
        {
            FileLabel fileLabel = (FileLabel)sender;
            this.SwitchControl(fileLabel.GetFileControlType());
        }

        private void fileLabelSave_Click(object sender, EventArgs e)
        {
            FileLabel fileLabel = (FileLabel)sender;
            this.SwitchControl(fileLabel.GetFileControlType());
        }

        private void fileLabelSaveAs_Click(object sender, EventArgs e)
        {
            FileLabel fileLabel = (FileLabel)sender;
            this.SwitchControl(fileLabel.GetFileControlType());
        }

        private void fileLabelImport_Click(object sender, EventArgs e)
        {
            FileLabel fileLabel = (FileLabel)sender;
            this.SwitchControl(fileLabel.GetFileControlType());
        }

        private void fileLabelExport_Click(object sender, EventArgs e)
        {
            FileLabel fileLabel = (FileLabel)sender;
            this.SwitchControl(fileLabel.GetFileControlType());
        }

        private void fileLabelPrint_Click(object sender, EventArgs e)
        {
            FileLabel fileLabel = (FileLabel)sender;
            this.SwitchControl(fileLabel.GetFileControlType());
        }

        /// <summary>
        /// Sharing and Account clicks can only arrive while those labels are visible, which
        /// EnableDisableControls ties to AllowDBConnections.
        /// </summary>
        private void fileLabelSharing_Click(object sender, EventArgs e)
        {
            FileLabel fileLabel = (FileLabel)sender;
            this.SwitchControl(fileLabel.GetFileControlType());
        }

        private void fileLabelClose_Click(object sender, EventArgs e)
        {
            FileLabel fileLabel = (FileLabel)sender;
            this.SwitchControl(fileLabel.GetFileControlType());
        }

        private void fileLabelAccount_Click(object sender, EventArgs e)
        {
            FileLabel fileLabel = (FileLabel)sender;
            this.SwitchControl(fileLabel.GetFileControlType());
        }

        private void fileLabelOptions_Click(object sender, EventArgs e)
        {
            FileLabel fileLabel = (FileLabel)sender;
            // Options, like Account and the other message-based items, ends up in a host message
            // and leaves the content panel empty.
            this.SwitchControl(fileLabel.GetFileControlType());
        }
        #endregion Events

        #region Methods
        /// <summary>
        /// Scans every child of the menu table. The exact type check skips the separator panel and
        /// the cancel picture.
        /// </summary>
        private void HighlightSelectedItem(Globals.FILECONTROL_TYPE fileControlType)
        {
            foreach (Control control in this.tableLayoutPanelFileMenu.Controls)
            {
                if (control.GetType() == typeof(FileLabel))
                {
                    FileLabel fileLabel = (FileLabel)control;
                    // Labels whose Tag is null are skipped entirely, so their selection state and
                    // background stay as they were.
                    if (fileLabel.Tag == null)
                    {
                        //do nothing;
                    }
                    else
                    {
                        // Exactly one label is marked selected when its type matches, and all
                        // others are reset to transparent. For example, choosing Save As colours
                        // only that label.
                        if (fileLabel.GetFileControlType() == fileControlType)
                        {
                            fileLabel.IsSelected = true;
                            fileLabel.BackColor = Globals.FileControlItemSelectedColor;
                        }
                        else
                        {
                            fileLabel.IsSelected = false;
                            fileLabel.BackColor = System.Drawing.Color.Transparent;
                        }
                    }
                }
            }
        }
        #endregion Methods
    }
}
