using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Diagnostics;
using Melnoro.PlugIn;

namespace Melnoro.CAD
{
    /**
     * @brief A form for displaying and editing plug-in options
     * 
     * This is a form for displaying and editing $CAD plug-in options
     */
    public partial class PHXCADOptionsForm : Form
    {
        //
        // instance
        //
        #region Instance

        private PHXCADPlugInSettings _settings;

        // license release time (< 0 = never release, 0 = immediately, > 0 = after N minutes)
        private int _licRelease;

        // restart time (<= 0 = never restart; 1 = restart after every run; > 1 = after N runs)
        private int _restart;

        // if true, perform operations programmatically
        private bool _programmatic;

        // CAD session this plug-in will run
        private PHXCADSession _cadSession;

        // true if the parameters in this form have changed
        private bool _hasChanged;

        // constructor -------------------------------------------------------

        /**
         * @brief Create a plug-in options form
         * @param s The plug-in settings
         * @param cadSession The CAD session
         */
        public PHXCADOptionsForm( PHXCADPlugInSettings s, PHXCADSession cadSession)
        {
            _settings = s;
            _cadSession = cadSession;

            // The controls and tab pages exist only after this call, so it must come before the
            // page removals and before _fromSettings.
            InitializeComponent();

            // if macros are not supported, remove the macro page
            if ( !cadSession.supportsMacros )
            {
                tabControl.TabPages.Remove( tabControl.TabPages[ "macroPage" ] );
            }

            // if visibility is not supported and start commands are not support, remove the startup page
            if ( !cadSession.supportsVisibility && !( cadSession.cadTool is IPHXStartCmd ) )
            {
                // The page is removed only when neither feature is supported. Otherwise it stays,
                // and the unsupported control is disabled.
                tabControl.TabPages.Remove( tabControl.TabPages[ "startUpPage" ] );
            }
            else
            {
                // if visibility is not supported, disable the control
                if ( !cadSession.supportsVisibility )
                {
                    visibleAtStartCheckBox.Enabled = false;
                }

                // if start commands are no supported, disable the control
                if ( ! (cadSession.cadTool is IPHXStartCmd) )
                {
                    startupCmd.Enabled = false;
                    startupCmdLabel.Enabled = false;
                }
            }

            // remove the remote host page
            tabControl.TabPages.Remove( tabControl.TabPages[ "remoteHostPage" ] );

            // initialize controls
            _fromSettings();

            // update controls
            _updateCtrls();
        }

        // internal methods --------------------------------------------------

        /**
         * @brief Event handler for when the dialog is loaded
         * @param sender The object sending the event
         * @param e Event information
         */
        private void PHXCADOptionsForm_Load( object sender, EventArgs e )
        {
            try
            {
                // read values
                LANVEMEXPlugInRegistry registry = new LANVEMEXPlugInRegistry( _cadSession.toolName );
                // Each key is cast to int, so a missing or differently typed value throws. The
                // catch below then keeps the designer size and position, for example on the first
                // open.
                Size size = new Size( ( int ) registry[ "OptionsW" ], ( int ) registry[ "OptionsH" ] );
                Point loc = new Point( ( int ) registry[ "OptionsX" ], ( int ) registry[ "OptionsY" ] );

                // set values
                this.Size = size;
                this.Location = loc;
                // This runs after size and location, so a saved tab name that matches no page
                // still leaves the restored layout in place. A page may be missing because the
                // constructor removed it for this tool.
                tabControl.SelectTab( ( string ) registry[ "OptionsTab" ] );

            }
            catch ( Exception ee )
            {
                // Failures are discarded so the dialog still opens.
                ee.ToString();
            }
        }

        /**
         * @brief Event handler for when the dialog is closed
         * 
         * This is called when user attempts to close the dialog
         * 
         * @param sender The object sending the event
         * @param e Event information
         */
        private void PHXCADOptionsForm_FormClosing( object sender, FormClosingEventArgs e )
        {
            // write values to the registry
            LANVEMEXPlugInRegistry registry = new LANVEMEXPlugInRegistry( _cadSession.toolName );
            try
            {
                // FormClosing runs for OK, Cancel and the close box, so the layout is saved in
                // every case.
                registry[ "OptionsX" ] = ( Int32 ) Location.X;
                registry[ "OptionsY" ] = ( Int32 ) Location.Y;
                registry[ "OptionsW" ] = ( Int32 ) Size.Width;
                registry[ "OptionsH" ] = ( Int32 ) Size.Height;
                // Load passes this Name to SelectTab, so renaming a page loses the saved
                // selection.
                registry[ "OptionsTab" ] = tabControl.SelectedTab.Name;
            }
            catch ( Exception ee )
            {
                ee.ToString();
            }
        }

        /**
         * @brief Initializes controls from plug-in settings
         */
        private void _fromSettings()
        {
            // Load the stored values before touching the spinners. Setting a spinner's Value
            // raises ValueChanged, which copies the spinner back into these fields.
            _licRelease = _settings.licRelease;
            _restart = _settings.restart;

            if ( _licRelease > 0 )
            {
                // The spinner is filled only for an after-N value, so otherwise it keeps its
                // designer default of 10. NumericUpDown throws when Value is outside Minimum and
                // Maximum, which are 0 and 100 here.
                licUpDown.Value = ( Decimal ) _licRelease;
            }

            if ( _restart > 1 )
            {
                // The restart spinner has Minimum 2 and Maximum 100, so a stored value above 100
                // throws here. Values of 1 or less leave the designer default of 50.
                restartUpDown.Value = ( Decimal ) _restart;
            }

            useRemote.Checked = _settings.useRemote;
            // The port spinner accepts 0 to 65535; a stored port outside that range throws.
            remotePort.Value = ( Decimal ) _settings.remotePort;
            remoteServer.Text = _settings.remoteServer;

            openMacroTextBox.Text = _settings.openMacro;
            beforeRunMacroTextBox.Text = _settings.beforeRunMacro;
            afterRunMacroTextBox.Text = _settings.afterRunMacro;
            closeMacroTextBox.Text = _settings.closeMacro;

            // only set the start command if it is supported
            if ( _cadSession.cadTool is IPHXStartCmd )
            {
                startupCmd.Text = _settings.startCmd;
            }

            visibleAtStartCheckBox.Checked = _settings.visibleAtStart;

            // Neither switch has a default case. A mode that matches no case leaves every button
            // in its group unchecked, as the designer creates them.
            switch ( _settings.outputFileMode )
            {
                case PHXCADPlugInSettings.OutputFileMode.CAD:
                    fileModeCAD.Checked = true;
                    fileModeUser.Checked = false;
                    break;
                case PHXCADPlugInSettings.OutputFileMode.USER:
                    fileModeCAD.Checked = false;
                    fileModeUser.Checked = true;
                    break;
            }

            userFolderTextBox.Text = _settings.userOutputFolder;
            // Set explicitly because CheckedChanged fires only when the value flips. For the CAD
            // case and for an unmatched mode, fileModeUser stays false and no event fires.
            userFolderTextBox.Enabled = fileModeUser.Checked;
            browseButton.Enabled = fileModeUser.Checked;

            switch ( _settings.outputWriteMode )
            {
                case PHXCADPlugInSettings.OutputWriteMode.NONE:
                    writeModeNone.Checked = true;
                    writeModeOverwrite.Checked = false;
                    writeModeAccumulate.Checked = false;
                    break;
                case PHXCADPlugInSettings.OutputWriteMode.OVERWRITE:
                    writeModeNone.Checked = false;
                    writeModeOverwrite.Checked = true;
                    writeModeAccumulate.Checked = false;
                    break;
                case PHXCADPlugInSettings.OutputWriteMode.ACCUMULATE:
                    writeModeNone.Checked = false;
                    writeModeOverwrite.Checked = false;
                    writeModeAccumulate.Checked = true;
                    break;
            }

        }

        /**
         * @brief Update plug-in settings from controls
         */
        private void _toSettings()
        {
            //
            // determine if different
            //
            if ( _settings.licRelease != _licRelease )
            {
                // _hasChanged is only ever set to true in this class. All comparisons must run
                // before the assignments below, or each field would compare equal to itself.
                _hasChanged = true;
            }
            if ( _settings.restart != _restart )
            {
                _hasChanged = true;
            }

            if ( _settings.openMacro != openMacroTextBox.Text )
            {
                _hasChanged = true;
            }
            if ( _settings.beforeRunMacro != beforeRunMacroTextBox.Text )
            {
                _hasChanged = true;
            }
            if ( _settings.afterRunMacro != afterRunMacroTextBox.Text )
            {
                _hasChanged = true;
            }
            if ( _settings.closeMacro != closeMacroTextBox.Text )
            {
                _hasChanged = true;
            }

            if ( _settings.remoteServer != remoteServer.Text )
            {
                _hasChanged = true;
            }
            if ( _settings.remotePort != ( int ) remotePort.Value )
            {
                _hasChanged = true;
            }
            if ( _settings.useRemote != useRemote.Checked )
            {
                _hasChanged = true;
            }

            if ( fileModeCAD.Checked )
            {
                if ( _settings.outputFileMode != PHXCADPlugInSettings.OutputFileMode.CAD )
                {
                    _hasChanged = true;
                }
            }
            if ( fileModeUser.Checked )
            {
                if ( _settings.outputFileMode != PHXCADPlugInSettings.OutputFileMode.USER )
                {
                    _hasChanged = true;
                }
            }

            if ( writeModeNone.Checked )
            {
                if ( _settings.outputWriteMode != PHXCADPlugInSettings.OutputWriteMode.NONE )
                {
                    _hasChanged = true;
                }
            }
            if ( writeModeOverwrite.Checked )
            {
                if ( _settings.outputWriteMode != PHXCADPlugInSettings.OutputWriteMode.OVERWRITE )
                {
                    _hasChanged = true;
                }
            }
            if ( writeModeAccumulate.Checked )
            {
                if ( _settings.outputWriteMode != PHXCADPlugInSettings.OutputWriteMode.ACCUMULATE )
                {
                    _hasChanged = true;
                }
            }

            if ( userFolderTextBox.Text != _settings.userOutputFolder )
            {
                _hasChanged = true;
            }
            if ( _settings.startCmd != startupCmd.Text )
            {
                _hasChanged = true;
            }
            if ( _settings.visibleAtStart != visibleAtStartCheckBox.Checked )
            {
                _hasChanged = true;
            }


            //
            // set the settings
            //

            // macro settings
            _settings.licRelease = _licRelease;
            _settings.restart = _restart;

            _settings.openMacro   = openMacroTextBox.Text;
            _settings.beforeRunMacro = beforeRunMacroTextBox.Text;
            _settings.afterRunMacro    = afterRunMacroTextBox.Text;
            _settings.closeMacro  = closeMacroTextBox.Text;

            _settings.remoteServer  = remoteServer.Text;
            _settings.remotePort    = ( int ) remotePort.Value;
            _settings.useRemote     = useRemote.Checked;

            _settings.startCmd = startupCmd.Text;

            _settings.visibleAtStart = visibleAtStartCheckBox.Checked;

            // If neither location button is checked, the stored mode is left as it was. The write
            // mode below behaves the same.
            if ( fileModeCAD.Checked )
            {
                _settings.outputFileMode = PHXCADPlugInSettings.OutputFileMode.CAD;
            }
            else if ( fileModeUser.Checked )
            {
                _settings.outputFileMode = PHXCADPlugInSettings.OutputFileMode.USER;
            }

            if ( writeModeNone.Checked )
            {
                _settings.outputWriteMode = PHXCADPlugInSettings.OutputWriteMode.NONE;
            }
            else if ( writeModeOverwrite.Checked )
            {
                _settings.outputWriteMode = PHXCADPlugInSettings.OutputWriteMode.OVERWRITE;
            }
            else if ( writeModeAccumulate.Checked )
            {
                _settings.outputWriteMode = PHXCADPlugInSettings.OutputWriteMode.ACCUMULATE;
            }

            _settings.userOutputFolder = userFolderTextBox.Text;
        }

        /**
         * @brief Indicates if the parameters in this form have changed
         * @returns True if the settings in this form have changed
         */
        public bool hasChanged
        {
            get { return _hasChanged; }
        }

        /**
         * @brief Updates controls on this form
         */
        private void _updateCtrls()
        {
            // Handlers check this flag and return early. Setting Checked below raises
            // CheckedChanged on every radio button, and without it they would rewrite _licRelease
            // and _restart and call back into this method.
            _programmatic = true;
            _updateLicCtrls();
            _updateRestartCtrls();
            _updateRemoteHostCtrls();
            _programmatic = false;
        }

        /**
         * @brief Updates license controls
         */
        private void _updateLicCtrls()
        {
            if ( _licRelease < 0 )
            {
                // The outer pair sits directly in groupBox2, while Immediately and After N sit in
                // panel2. That makes them two separate radio groups, so each level is set by hand.
                licNeverButton.Checked = true;
                licCloseButton.Checked = false;

                // In never-release mode, Immediately is still checked. Switching to Close then
                // reads it in licCloseButton_CheckedChanged and yields 0.
                licImmediatelyButton.Checked = true;
                licAfterNButton.Checked = false;
            }
            else
            {
                licNeverButton.Checked = false;
                licCloseButton.Checked = true;

                if ( _licRelease == 0 )
                {
                    licImmediatelyButton.Checked = true;
                    licAfterNButton.Checked = false;
                }
                else
                {
                    licImmediatelyButton.Checked = false;
                    licAfterNButton.Checked = true;
                    licUpDown.Value = ( Decimal ) _licRelease;
                }
            }

            // The sub-options apply only when $CAD is closed when idle. The minutes spinner is
            // live only for a value above 0, e.g. 10 minutes.
            bool parallel = ( _licRelease < 0 )? false : true;
            licImmediatelyButton.Enabled = parallel;
            licAfterNButton.Enabled = parallel;
            licUpDown.Enabled = ( _licRelease > 0 );
        }

        /**
         * @brief Updates restart controls
         */
        private void _updateRestartCtrls()
        {
            // Any value of 0 or below means never restart. The handlers store -1 for it.
            if ( _restart <= 0 )
            {
                restartNeverButton.Checked = true;
                restartEveryButton.Checked = false;
                restartNButton.Checked = false;
            }
            else if ( _restart == 1 )
            {
                restartNeverButton.Checked = false;
                restartEveryButton.Checked = true;
                restartNButton.Checked = false;
            }
            else
            {
                restartNeverButton.Checked = false;
                restartEveryButton.Checked = false;
                restartNButton.Checked = true;
            }

            // The spinner's Minimum of 2 keeps an after-N value apart from 1, which means restart
            // after every run.
            restartUpDown.Enabled = ( _restart > 1 );
        }

        /**
         * @brief Update remote host controls
         */
        private void _updateRemoteHostCtrls()
        {
            if ( useRemote.Checked )
            {
                remoteHostGroupBox.Enabled = true;
            }
            else
            {
                remoteHostGroupBox.Enabled = false;
            }
        }

        //
        // event handlers
        //

        /**
         * @brief Event handler for OK button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void okButton_Click( object sender, EventArgs e )
        {
            // Settings are written only on OK. Cancel leaves _settings untouched and drops the
            // edits held in _licRelease and _restart.
            DialogResult = DialogResult.OK;
            _toSettings();

            Close();
        }

        /**
         * @brief Event handler for Cancel button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void cancelButton_Click( object sender, EventArgs e )
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        // license event handlers --------------------------------------------

        /**
         * @brief Event handler for license Never button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void licNeverButton_CheckedChanged( object sender, EventArgs e )
        {
            if ( _programmatic )
            {
                return;
            }

            // CheckedChanged fires both for the button losing its check and for the one gaining
            // it. Only the newly checked button acts.
            if ( !licNeverButton.Checked )
            {
                return;
            }

            // -1 stands for never releasing the licence.
            _licRelease = -1;
            _updateCtrls();
        }

        /**
         * @brief Event handler for license Close button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void licCloseButton_CheckedChanged( object sender, EventArgs e )
        {
            if ( _programmatic )
            {
                return;
            }

            if ( !licCloseButton.Checked )
            {
                return;
            }

            // Close mode takes its number from whichever sub-option is checked. Immediately gives
            // 0, and After N with the spinner at 10 gives 10.
            if ( licImmediatelyButton.Checked )
            {
                _licRelease = 0;
            }
            else
            {
                _licRelease = ( int ) licUpDown.Value;
            }

            _updateCtrls();
        }

        /**
         * @brief Event handler for license Immediately button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void licImmediatelyButton_CheckedChanged( object sender, EventArgs e )
        {
            if ( _programmatic )
            {
                return;
            }

            if ( !licImmediatelyButton.Checked )
            {
                return;
            }

            _licRelease = 0;
            _updateCtrls();
        }

        /**
         * @brief Event handler for license After N button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void licAfterNButton_CheckedChanged( object sender, EventArgs e )
        {
            if ( _programmatic )
            {
                return;
            }

            if ( !licAfterNButton.Checked )
            {
                return;
            }

            _licRelease = ( int ) licUpDown.Value;
            _updateCtrls();
        }

        /**
         * @brief Event handler for license minutes value changed
         * @param sender The object sending the event
         * @param e Event information
         */
        private void licUpDown_ValueChanged( object sender, EventArgs e )
        {
            // This handler has no _programmatic guard. Assignments to licUpDown.Value in
            // _fromSettings and _updateLicCtrls also land here, with the value already held. A
            // spinner value of 0 reads as immediate release under the field's encoding.
            _licRelease = ( int ) licUpDown.Value;
        }

        // restart event handlers --------------------------------------------

        /**
         * @brief Event handler for restart Never button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void restartNeverButton_CheckedChanged( object sender, EventArgs e )
        {
            if ( _programmatic )
            {
                return;
            }

            if ( !restartNeverButton.Checked )
            {
                return;
            }

            // -1 stands for never restarting.
            _restart = -1;
            _updateCtrls();
        }

        /**
         * @brief Event handler for restart Every button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void restartEveryButton_CheckedChanged( object sender, EventArgs e )
        {
            if ( _programmatic )
            {
                return;
            }

            if ( !restartEveryButton.Checked )
            {
                return;
            }

            _restart = 1;
            _updateCtrls();
        }

        /**
         * @brief Event handler for restart Every N button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void restartNButton_CheckedChanged( object sender, EventArgs e )
        {
            if ( _programmatic )
            {
                return;
            }

            if ( !restartNButton.Checked )
            {
                return;
            }

            // The spinner's Minimum makes this at least 2, never the every-run value of 1.
            _restart = ( int ) restartUpDown.Value;
            _updateCtrls();
        }

        /**
         * @brief Event handler for restart value changed
         * @param sender The object sending the event
         * @param e Event information
         */
        private void restartUpDown_ValueChanged( object sender, EventArgs e )
        {
            _restart = ( int ) restartUpDown.Value;
        }

        // macro event handlers ----------------------------------------------

        /**
         * @brief Event handler for open macro button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void openMacroButton_Click( object sender, EventArgs e )
        {
            string macro = _doBrowseMacro();
            if ( macro != null )
            {
                openMacroTextBox.Text = macro;
            }
        }

        /**
         * @brief Event handler for before run macro button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void beforeRunMacroButton_Click( object sender, EventArgs e )
        {
            string macro = _doBrowseMacro();
            if ( macro != null )
            {
                beforeRunMacroTextBox.Text = macro;
            }
        }

        private void afterRunMacroButton_Click( object sender, EventArgs e )
        {
            string macro = _doBrowseMacro();
            if ( macro != null )
            {
                afterRunMacroTextBox.Text = macro;
            }
        }

        /**
         * @brief Event handler for close macro button
         * @param sender The object sending the event
         * @param e Event information
         */
        private void closeMacroButton_Click( object sender, EventArgs e )
        {
            string macro = _doBrowseMacro();
            if ( macro != null )
            {
                closeMacroTextBox.Text = macro;
            }
        }

        /**
         * @brief Gets a macro from a file browser dialog
         */
        private string _doBrowseMacro()
        {
            // The cast throws unless the tool implements IPHXCADMacroSupport. The buttons that
            // call this sit on the macro page, which the constructor removes when macros are not
            // supported.
            IPHXCADMacroSupport ms = ( IPHXCADMacroSupport ) _cadSession.cadTool;
            // The tool's filter replaces the designer's "All Files" filter on every call.
            selectMacroFileDialog.Filter = ( string ) ms.macroFileFilter;
            // A null return means the user cancelled, so callers keep the existing text.
            if ( selectMacroFileDialog.ShowDialog( this ) == DialogResult.OK )
            {
                return selectMacroFileDialog.FileName;
            }
            else
            {
                return null;
            }
        }

        /**
         * @brief Event handler for remote host checkbox
         * @param sender The object sending the event
         * @param e Event information
         */
        private void useRemote_CheckedChanged( object sender, EventArgs e )
        {
            // This handler needs no _programmatic guard because it changes only enablement, not
            // stored values.
            _updateRemoteHostCtrls();
        }

        private void fileModeUser_CheckedChanged( object sender, EventArgs e )
        {
            if ( fileModeUser.Checked )
            {
                userFolderTextBox.Enabled = true;
                browseButton.Enabled = true;
            }
            else
            {
                userFolderTextBox.Enabled = false;
                browseButton.Enabled = false;
            }
        }

        private void browseButton_Click( object sender, EventArgs e )
        {
            // Seeding the dialog with the current text makes it open at the folder already chosen.
            folderBrowseDialog.SelectedPath = userFolderTextBox.Text;

            if ( folderBrowseDialog.ShowDialog() == DialogResult.OK )
            {
                userFolderTextBox.Text = folderBrowseDialog.SelectedPath;
            }
        }

        private void fileModeNone_CheckedChanged( object sender, EventArgs e )
        {
            // The save location has no effect when no files are written.
            saveLocGroupBox.Enabled = !writeModeNone.Checked;
        }

        private void helpButton_Click( object sender, EventArgs e )
        {
            // The help file is expected in the folder of the tool's assembly.
            Process.Start( LANVEMEXPlugInUtilities.getAssemblyPath( _cadSession.getCADToolAssembly() ) + "\\plugin.chm" );
        }

        #endregion

    }

}
