/*
 * Parses a place string of four parts joined by "@@2@@" into read-only values: path, type name,
 * location and identifier. The whole string is kept as CompleteInformation. The constructor clears
 * every field and then parses. Input that is null, empty or does not split into exactly four parts
 * keeps the defaults, so IsValid reports false. The display path comes from the path for computer
 * places and from the location for database places. Equality compares all six values, while the
 * hash uses only the complete string.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Text.RegularExpressions;

using static GalvaNo.Globals;

namespace GalvaNo
{
    public class Place
    {
        /// <summary>
        /// Set only when parsing succeeds; IsValid treats "" here as an unparsed place.
        /// </summary>
        private string _completeInformation;
        private string _path;
        private string _displayPath;           //the name displayed
        private PLACE_TYPE _type;             //the type of thing it is
        private string _location;
        private string _identifier;


        #region Properties
        public string CompleteInformation
        {
            get { return _completeInformation; }
        }
        /// <summary>
        /// Only Path can be changed after construction, and changing it leaves CompleteInformation
        /// and DisplayPath as they were parsed.
        /// </summary>
        public string Path
        {
            get { return _path; }
            set { _path = value; }
        }
        public string DisplayPath
        {
            get { return _displayPath; }
        }
        public PLACE_TYPE Type
        {
            get { return _type; }
        }
        public string Location
        {
            get { return _location; }
        }
        public string Identifier
        {
            get { return _identifier; }
        }
        #endregion

        #region Constructor
        public Place(string placeString)
        {
            SetDefaultValues();
            ParsePlaceString(placeString);
        }
        #endregion

        #region Methods
        private void ParsePlaceString(string placeString)
        {
            if (String.IsNullOrEmpty(placeString))
            {
                return;
            }

            // The separator contains no regex metacharacters, so it is matched literally. For
            // example, "C:\x@@2@@COMPUTER@@2@@loc@@2@@id" splits into four parts. An extra
            // separator or a missing one fails the count check below.
            List<string> splitString = Regex.Split(placeString, "@@2@@").ToList();

            if (splitString.Count != 4) //we should have 4 items in here
            {
                return;
            }


            // Assigned only after the count check, so a rejected string leaves CompleteInformation
            // as "".
            _completeInformation = placeString;
            _path = splitString[0];

            PLACE_TYPE parsedType;
            // Case is ignored, so "computer" matches COMPUTER; a type name that does not parse
            // becomes UNKNOWN.
            if (Enum.TryParse<PLACE_TYPE>(splitString[1], true, out parsedType))
            {
                _type = parsedType;
            }
            else
            {
                _type = PLACE_TYPE.UNKNOWN;
            }

            _location = splitString[2];

            _identifier = splitString[3];

            //gotta generate the display path
            if (_type == PLACE_TYPE.COMPUTER)
            {
                _displayPath = Globals.GenerateDisplayPath(_path, _type);

            }
            else if (_type == PLACE_TYPE.DATABASE)
            {
                _displayPath = Globals.GenerateDisplayPath(_location, _type);
            }


        }

        /// <summary>
        /// Path and DisplayPath are not checked, so a place with an empty path can still be valid;
        /// a type name that failed to parse makes the place invalid.
        /// </summary>
        public bool IsValid()
        {
            if (_completeInformation == "" ||
                _type == PLACE_TYPE.UNKNOWN ||
                _location == "" ||
                _identifier == "")
            {
                return false;
            }

            return true;
        }

        public void SetDefaultValues()
        {
            _completeInformation = "";
            _path = "";
            _displayPath = "";
            _type = PLACE_TYPE.UNKNOWN;
            _location = "";
            _identifier = "";
        }

        /// <summary>
        /// Copies the fields directly without parsing again; a null source leaves this instance
        /// unchanged.
        /// </summary>
        public void Copy(Place source)
        {
            if (source == null)
            {
                return;
            }

            _completeInformation = source.CompleteInformation;
            _path = source.Path;
            _displayPath = source.DisplayPath;
            _type = source.Type;
            _location = source.Location;
            _identifier = source.Identifier;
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

            Place new_obj = (Place)obj;

            return CompareFields(new_obj);
        }

        public bool Equals(Place p)
        {
            if (p == null)
            {
                return false;
            }

            return CompareFields(p);
        }

        public static bool operator ==(Place a, Place b)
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

            // Uses the same six comparisons as CompareFields, so == and Equals agree for non-null
            // operands.
            return a.CompleteInformation == b.CompleteInformation &&
                    a.Path == b.Path &&
                    a.DisplayPath == b.DisplayPath &&
                    a.Type == b.Type &&
                    a.Location == b.Location &&
                    a.Identifier == b.Identifier;
        }

        public static bool operator !=(Place a, Place b)
        {
            return !(a == b);
        }

        private bool CompareFields(Place p)
        {
            if (p == null)
            {
                return false;
            }

            return this.CompleteInformation == p.CompleteInformation &&
                    this.Path == p.Path &&
                    this.DisplayPath == p.DisplayPath &&
                    this.Type == p.Type &&
                    this.Location == p.Location &&
                    this.Identifier == p.Identifier;
        }

        public override int GetHashCode()
        {
            // Equal places have the same CompleteInformation, so its hash agrees with Equals.
            return _completeInformation == null ? 0 : _completeInformation.GetHashCode();
        }
        #endregion

    }
}
