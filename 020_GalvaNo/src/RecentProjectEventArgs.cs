/*
 * Carries the Place of a clicked recent-project entry to controlClicked subscribers; the value is
 * fixed when the object is built.
 */
using System;

namespace GalvaNo
{
    public class RecentProjectEventArgs : EventArgs
    {
        #region Class Variables
        private readonly Place _place;

        #endregion

        #region Constructor
        public RecentProjectEventArgs(Place place)
        {
            _place = place;
        }
        #endregion

        #region Properties
        public Place Place { get { return _place; } }
        #endregion
    }
}
