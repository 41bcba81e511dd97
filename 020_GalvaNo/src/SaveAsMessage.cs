/*
 * Holds the save-as view's shared state: a place, a computer folder and a place switch, created
 * once in the constructor with the SAVEAS control type and the switch starting at COMPUTER. Each
 * setter passes the assigned value to the held object's Copy method instead of replacing the
 * reference, then raises its event with the held object. Because the same three objects are shared
 * with every reader and every event args, a change through one setter is visible everywhere at
 * once. SetDefaultValues resets them in place without raising events.
 */
using System;

namespace GalvaNo
{
    public class SaveAsMessage
    {
        #region definitions

        public delegate void SaveAsPlaceChangedHandler(object sender, SaveAsPlaceEventArgs e);
        public delegate void SaveAsFolderChangedHandler(object sender, SaveAsFolderEventArgs e);
        /// <summary>
        /// Nested here, so it is a different type from OpenMessage's handler of the same name; its
        /// handlers take SaveAsPlaceSwitchEventArgs.
        /// </summary>
        public delegate void PlaceSwitchChangedHandler(object sender, SaveAsPlaceSwitchEventArgs e);

        #endregion definitions

        #region vars

        private Place _saveAsPlace;
        private ComputerFolder _saveAsFolder;
        private PlaceSwitch _placeSwitch;

        #endregion vars

        #region events

        public event SaveAsPlaceChangedHandler saveAsPlaceChanged;
        public event SaveAsFolderChangedHandler saveAsFolderChanged;
        public event PlaceSwitchChangedHandler saveAsPlaceSwitchChanged;

        #endregion events

        #region constructors
        public SaveAsMessage()
        {
            _saveAsPlace = new Place("");
            _saveAsFolder = new ComputerFolder("", Globals.FILECONTROL_TYPE.SAVEAS);
            _placeSwitch = new PlaceSwitch(Globals.PLACESWITCH.COMPUTER, "Computer", Globals.FILECONTROL_TYPE.SAVEAS);
        }

        #endregion constructors
        #region publics

        public Place SaveAsPlace
        {
            get
            {
                return _saveAsPlace;
            }
            set
            {
                // Assigning the held instance itself is skipped, so in-place edits followed by
                // reassigning raise nothing; a different instance always goes through Copy and the
                // event.
                if (_saveAsPlace != value)
                {
                    _saveAsPlace.Copy(value);

                    if (saveAsPlaceChanged != null)
                    {
                        // Handlers receive the held place after Copy, not the caller's object, so
                        // keeping a reference to the args' Place tracks later changes too.
                        SaveAsPlaceEventArgs e = new SaveAsPlaceEventArgs(_saveAsPlace);
                        saveAsPlaceChanged(this, e);
                    }
                }
            }
        }

        public ComputerFolder SaveAsFolder
        {
            get
            {
                return _saveAsFolder;
            }
            set
            {
                if (_saveAsFolder != value)
                {
                    // The held folder keeps its identity; only its state is updated through Copy
                    // before saveAsFolderChanged fires.
                    _saveAsFolder.Copy(value);

                    if (saveAsFolderChanged != null)
                    {
                        SaveAsFolderEventArgs e = new SaveAsFolderEventArgs(_saveAsFolder);
                        saveAsFolderChanged(this, e);
                    }
                }
            }
        }

        public PlaceSwitch PlaceSwitch
        {
            get
            {
                return _placeSwitch;
            }
            set
            {
                if (_placeSwitch != value)
                {
                    _placeSwitch.Copy(value);

                    // Handlers are called synchronously after Copy, so inside a handler the getter
                    // already returns the updated switch.
                    if (saveAsPlaceSwitchChanged != null)
                    {
                        SaveAsPlaceSwitchEventArgs e = new SaveAsPlaceSwitchEventArgs(_placeSwitch);
                        saveAsPlaceSwitchChanged(this, e);
                    }
                }
            }
        }

        public void SetDefaultValues()
        {
            _saveAsPlace.SetDefaultValues();
            _saveAsFolder.SetDefaultValues();
            // Resets happen in place through each object's own method, so no save-as event fires
            // and listeners must re-read the getters.
            _placeSwitch.SetDefaultVaults();
        }

        #endregion publics
    }

    public class SaveAsPlaceEventArgs : EventArgs
    {
        #region vars

        private readonly Place _place;

        #endregion vars

        #region constructors

        public SaveAsPlaceEventArgs(Place place)
        {
            this._place = place;
        }

        #endregion constructors

        #region publics

        public Place Place
        {
            get
            {
                return _place;
            }
        }

        #endregion publics
    }

    public class SaveAsFolderEventArgs : EventArgs
    {
        #region vars

        private readonly ComputerFolder _computerFolder;

        #endregion vars

        #region constructors

        public SaveAsFolderEventArgs(ComputerFolder computerFolder)
        {
            this._computerFolder = computerFolder;
        }

        #endregion constructors

        #region publics

        public ComputerFolder ComputerFolder
        {
            get
            {
                return _computerFolder;
            }
        }

        #endregion publics
    }

    /// <summary>
    /// Carries the held switch rather than a snapshot, so its values may change after the event
    /// returns.
    /// </summary>
    public class SaveAsPlaceSwitchEventArgs : EventArgs
    {
        #region vars

        private readonly PlaceSwitch _placeSwitch;

        #endregion vars

        #region constructors

        public SaveAsPlaceSwitchEventArgs(PlaceSwitch placeSwitch)
        {
            this._placeSwitch = placeSwitch;
        }

        #endregion constructors

        #region publics

        public PlaceSwitch PlaceSwitch
        {
            get
            {
                return _placeSwitch;
            }
        }

        #endregion publics
    }
}
