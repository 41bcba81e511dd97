/*
 * Holds a folder's full path, the last backslash-separated segment of that path as its name, a
 * display form of the path and a file-control type. The constructor stores the type, clears the
 * three strings, then parses the path; a null or empty path leaves all three strings as "". Copy,
 * the equality members and GetHashCode all work over the same four values, so two instances are
 * equal exactly when path, display path, name and type all match.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;

using static GalvaNo.Globals;

namespace GalvaNo
{
    public class ComputerFolder
    {
        private string _path; //Path
        private string _displayPath;
        private string _name;           //the name displayed

        /// <summary>
        /// Set only by the constructor, the property setter or Copy; SetDefaultValues does not
        /// reset it.
        /// </summary>
        FILECONTROL_TYPE _fileControlType;

        #region Properties
        public string Path
        {
            get { return _path; }
            set { _path = value; }
        }
        public string DisplayPath
        {
            get { return _displayPath; }
            set { _displayPath = value; }
        }
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        public FILECONTROL_TYPE FileControlType
        {
            get { return _fileControlType; }
            set { _fileControlType = value; }
        }
        #endregion

        #region Constructor
        public ComputerFolder(string folderPath, FILECONTROL_TYPE fileControlType)
        {
            // Stored before SetDefaultValues, which clears only the three strings, so the type is
            // kept even when the path is null or empty.
            _fileControlType = fileControlType;

            SetDefaultValues();
            ParsePlaceString(folderPath);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Splits on backslash only, and Split always yields at least one element, so Last never
        /// throws. For "C:\Data\Reports" the name is "Reports"; a trailing backslash, as in
        /// "C:\Data\", gives an empty name.
        /// </summary>
        private void ParsePlaceString(string folderPath)
        {
            if (String.IsNullOrEmpty(folderPath))
            {
                return;
            }

            _path = folderPath;

            List<string> splitString = _path.Split(new char[] { '\\' }).ToList();

            _name = splitString.Last();


            // Uses the COMPUTER place type, the same type Place passes when it builds the display
            // path for a computer place.
            _displayPath = Globals.GenerateDisplayPath(_path, PLACE_TYPE.COMPUTER);
            


        }

        public void SetDefaultValues()
        {
            _path = "";
            _displayPath = "";
            _name = "";
        }

        /// <summary>
        /// A null source leaves this instance unchanged.
        /// </summary>
        public void Copy(ComputerFolder source)
        {
            if (source == null)
            {
                return;
            }

            _path = source.Path;
            _displayPath = source.DisplayPath;
            _name = source.Name;
            _fileControlType = source.FileControlType;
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

            ComputerFolder new_obj = (ComputerFolder)obj;

            return CompareFields(new_obj);
        }

        public bool Equals(ComputerFolder cf)
        {
            // This goes through the overloaded == operator, which returns true here only when cf
            // is a null reference.
            if (cf == null)
            {
                return false;
            }

            return CompareFields(cf);
        }

        public static bool operator ==(ComputerFolder a, ComputerFolder b)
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

            // Compares the same four values as CompareFields, so == and Equals agree for non-null
            // operands.
            return a.Path == b.Path &&
                    a.DisplayPath == b.DisplayPath &&
                    a.Name == b.Name &&
                    a.FileControlType == b.FileControlType;
        }

        public static bool operator !=(ComputerFolder a, ComputerFolder b)
        {
            return !(a == b);
        }

        private bool CompareFields(ComputerFolder cf)
        {
            if (cf == null)
            {
                return false;
            }

            return this.Path == cf.Path &&
                    this.DisplayPath == cf.DisplayPath &&
                    this.Name == cf.Name &&
                    this.FileControlType == cf.FileControlType;
        }

        /// <summary>
        /// Combines the four values with the seeds 17 and 23, and unchecked lets the multiplication
        /// wrap on overflow even in a checked build. A null string adds 0. All fields are mutable,
        /// so changing one after adding the instance to a hashed collection changes its hash.
        /// </summary>
        public override int GetHashCode()
        {
            unchecked
            {
                int hash = 17;
                hash = hash * 23 + (_path == null ? 0 : _path.GetHashCode());
                hash = hash * 23 + (_displayPath == null ? 0 : _displayPath.GetHashCode());
                hash = hash * 23 + (_name == null ? 0 : _name.GetHashCode());
                hash = hash * 23 + _fileControlType.GetHashCode();
                return hash;
            }
        }
        #endregion
    }
}
