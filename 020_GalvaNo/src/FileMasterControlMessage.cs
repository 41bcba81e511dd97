/*
 * Holds the current file control type, starting at UNKNOWN, and raises fileControlChanged with the
 * new type whenever the setter stores a different value.
 */
using System;

namespace GalvaNo
{
    public class FileMasterControlMessage
    {
        public delegate void FileControlChangedHandler(object sender, FileMasterControlEventArgs e);

        public class FileMasterControlEventArgs : EventArgs
        {
            private readonly Globals.FILECONTROL_TYPE _fileControlType;

            public FileMasterControlEventArgs(Globals.FILECONTROL_TYPE fileControlType)
            {
                this._fileControlType = fileControlType;
            }

            public Globals.FILECONTROL_TYPE FileControlType
            {
                get
                {
                    return _fileControlType;
                }
            }
        }
        
        private Globals.FILECONTROL_TYPE _fileControlType = Globals.FILECONTROL_TYPE.UNKNOWN;
        
        public event FileControlChangedHandler fileControlChanged;

        public Globals.FILECONTROL_TYPE FileControlType
        {
            get
            {
                return (_fileControlType); 
            }
            set
            {
                // Assigning the value already held does nothing, so handlers run only on an actual
                // change.
                if (_fileControlType != value)
                {
                    _fileControlType = value;

                    if (fileControlChanged != null)
                    {
                        FileMasterControlEventArgs e = new FileMasterControlEventArgs(_fileControlType);
                        fileControlChanged(this, e);
                    }
                }
            }
        }

        public void SetDefaultValues()
        {
            // Writes the field directly rather than through the setter, so no event is raised for
            // the reset; a later assignment of the previous type will then notify again, since the
            // stored value now differs.
            _fileControlType = Globals.FILECONTROL_TYPE.UNKNOWN;
        }
    }
}
