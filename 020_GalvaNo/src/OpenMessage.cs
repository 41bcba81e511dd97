/*
 * Holds the open view's shared selection state: a place, a computer folder and a place switch,
 * each created once in the constructor and kept for the life of the instance. The setters never
 * replace these objects; they hand the incoming value to the held object's Copy method and then
 * raise the matching event, passing the held object itself. Getters and event args therefore share
 * one live reference per item. SetDefaultValues resets all three in place and raises no event.
 */
using System;

namespace GalvaNo
{
    public class OpenMessage 
    {
        #region definitions

        public delegate void OpenPlaceChangedHandler(object sender, OpenPlaceEventArgs e);
        public delegate void OpenFolderChangedHandler(object sender, OpenFolderEventArgs e);
        public delegate void PlaceSwitchChangedHandler(object sender, PlaceSwitchEventArgs e);

        #endregion definitions

        #region vars

        private Place _openPlace;
        private ComputerFolder _openFolder;
        private PlaceSwitch _placeSwitch;

        #endregion vars

        #region events

        public event OpenPlaceChangedHandler openPlaceChanged;
        public event OpenFolderChangedHandler openFolderChanged;
        public event PlaceSwitchChangedHandler placeSwitchChanged;

        #endregion events

        #region constructors
        public OpenMessage()
        {
            // The held objects exist from construction on and are never reassigned, so the getters
            // never return null.
            _openPlace = new Place("");
            _openFolder = new ComputerFolder("", Globals.FILECONTROL_TYPE.OPEN);
            _placeSwitch = new PlaceSwitch(Globals.PLACESWITCH.RECENTPROJECTS, Globals.GetDisplayName(26312, "Recent Projects"), Globals.FILECONTROL_TYPE.OPEN);
        }

        #endregion constructors
        #region publics

        public Place OpenPlace
        {
			get
            {
                return _openPlace;
			}
            set
            {
                // Assigning back the instance the getter returned is skipped, so editing it in
                // place and reassigning raises no event; any other instance, even with the same
                // contents, goes through Copy and is notified.
                if (_openPlace != value)
                {
                    _openPlace.Copy(value);

                    if (openPlaceChanged != null)
                    {
                        // The args wrap the held object, not the caller's value, so handlers see
                        // the state after Copy and keep seeing later changes.
                        OpenPlaceEventArgs e = new OpenPlaceEventArgs(_openPlace);
                        openPlaceChanged(this, e); 
                    }
                }
            }
        }

        public ComputerFolder OpenFolder
        {
            get
            {
                return _openFolder;
            }
            set
            {
                if (_openFolder != value)
                {
                    // As with OpenPlace, the held folder keeps its identity and takes the new
                    // value through Copy before the event fires.
                    _openFolder.Copy(value);

                    if (openFolderChanged != null)
                    {
                        OpenFolderEventArgs e = new OpenFolderEventArgs(_openFolder);
                        openFolderChanged(this, e);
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
                    // Copy runs before the event, so placeSwitchChanged handlers read the updated
                    // switch from either the args or the getter.
                    _placeSwitch.Copy(value);

                    if (placeSwitchChanged != null)
                    {
                        PlaceSwitchEventArgs e = new PlaceSwitchEventArgs(_placeSwitch);
                        placeSwitchChanged(this, e);
                    }
                }
            }
        }

        public void SetDefaultValues()
        {
            _openPlace.SetDefaultValues();
            _openFolder.SetDefaultValues();
            // Each object resets itself in place; listeners are not notified and must re-read the
            // getters.
            _placeSwitch.SetDefaultVaults();
        }

        #endregion publics
    }

    /// <summary>
    /// The wrapped Place is the message's held object, so reading it later gives the current state
    /// rather than a snapshot.
    /// </summary>
    public class OpenPlaceEventArgs : EventArgs
    {
        #region vars

        private readonly Place _place;

        #endregion vars

        #region constructors

        public OpenPlaceEventArgs(Place place)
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

    public class OpenFolderEventArgs : EventArgs
    {
        #region vars

        private readonly ComputerFolder _computerFolder;

        #endregion vars

        #region constructors

        public OpenFolderEventArgs(ComputerFolder computerFolder)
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

    public class PlaceSwitchEventArgs : EventArgs
    {
        #region vars

        private readonly PlaceSwitch _placeSwitch;

        #endregion vars

        #region constructors

        public PlaceSwitchEventArgs(PlaceSwitch placeSwitch)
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
