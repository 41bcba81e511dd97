/*
 * Pairs a PLACESWITCH value with a place name and a file-control type, all supplied by the
 * constructor. Switch and PlaceName have no setters, so after construction they change only
 * through SetDefaultVaults and Copy; FileControlType can also be set directly. Equality and
 * hashing both use all three values.
 */
using System;

using static GalvaNo.Globals;

namespace GalvaNo {
  public class PlaceSwitch {
    private PLACESWITCH _placeSwitch;
    private string _placeName;
    private FILECONTROL_TYPE _fileControlType;

    #region Properties
    public PLACESWITCH Switch {
      get { return _placeSwitch; }
    }
    public string PlaceName {
      get { return _placeName; }
    }
    public FILECONTROL_TYPE FileControlType {
      get { return _fileControlType; }
      set { _fileControlType = value; }
    }
        #endregion

        #region Constructor
        /// <summary>
        /// No validation is done; a null placeName is stored as null, which the equality members
        /// compare directly and the hash treats as 0.
        /// </summary>
        public PlaceSwitch(PLACESWITCH placeSwitch, string placeName, FILECONTROL_TYPE fileControlType)
        {
            _placeSwitch = placeSwitch;
            _placeName = placeName;
            _fileControlType = fileControlType;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Resets the switch to UNKNOWN and the name to "", but leaves FileControlType unchanged.
        /// </summary>
        public void SetDefaultVaults()
        {
            _placeSwitch = PLACESWITCH.UNKNOWN;
            _placeName = "";
        }

        /// <summary>
        /// A null source leaves this instance unchanged.
        /// </summary>
        public void Copy(PlaceSwitch source)
        {
            if (source == null)
            {
                return;
            }

            _placeSwitch = source.Switch;
            _placeName = source.PlaceName;
        }
        #endregion

        #region Equality and Hashing
        public override bool Equals(object obj)
        {
            // If the passed object is null
            if (obj == null)
            {
                return false;
            }

            //if the argument isn't of type this (can't be equal then)
            if (!GetType().Equals(obj.GetType()))
            {

                return false;
            }

            PlaceSwitch new_obj = (PlaceSwitch)obj;

            return CompareFields(new_obj);
        }

        public bool Equals(PlaceSwitch ps)
        {
            if (ps == null)
            {
                return false;
            }

            return CompareFields(ps);
        }

        public static bool operator ==(PlaceSwitch a, PlaceSwitch b)
        {
            // If both are null, or both are same instance, return true.
            if (object.ReferenceEquals(a, b))
            {
                return true;
            }

            // If one is null, but not both, return false.
            if (((object)a == null) || ((object)b == null))
            {
                return false;
            }

            // Mirrors CompareFields, so == and Equals agree for non-null operands.
            return a.Switch == b.Switch &&
                    a.PlaceName == b.PlaceName &&
                    a.FileControlType == b.FileControlType;
        }

        public static bool operator !=(PlaceSwitch a, PlaceSwitch b)
        {
            return !(a == b);
        }

        private bool CompareFields(PlaceSwitch ps)
        {
            if (ps == null)
            {
                return false;
            }

            return this.Switch == ps.Switch &&
                    this.PlaceName == ps.PlaceName &&
                    this.FileControlType == ps.FileControlType;
        }

        /// <summary>
        /// Combines the three values with the seeds 17 and 31, and unchecked lets the
        /// multiplication wrap on overflow even in a checked build. A null name contributes 0.
        /// Changing a value after adding the instance to a hashed collection changes its hash.
        /// </summary>
        public override int GetHashCode()
        {
            unchecked
            {
                int hash = 17;
                hash = hash * 31 + _placeSwitch.GetHashCode();
                hash = hash * 31 + (_placeName == null ? 0 : _placeName.GetHashCode());
                hash = hash * 31 + _fileControlType.GetHashCode();
                return hash;
            }
        }
        #endregion
    }
}
