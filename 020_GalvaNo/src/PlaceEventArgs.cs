/*
 * Carries the PlaceSwitch of a clicked place tile to controlClicked handlers.
 */
using System;

namespace GalvaNo
{
	public class PlaceEventArgs : EventArgs
	{
		private readonly PlaceSwitch _placeSwitch;

		public PlaceEventArgs(PlaceSwitch placeSwitch)
		{
			this._placeSwitch = placeSwitch;
		}

		public PlaceSwitch PlaceSwitch
		{
			get { return _placeSwitch; }
		}
	}
}
