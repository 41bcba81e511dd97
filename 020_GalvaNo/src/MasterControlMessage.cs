/*
 * Holds the currently selected control type and tells masterControlChanged subscribers when a
 * different Type is assigned, passing that Type in the event args.
 */
using System;

namespace GalvaNo
{
    public class MasterControlMessage
    {
        #region definitions

        public delegate void MasterControlChangedHandler(object sender, MasterControlEventArgs e);
        
		public class MasterControlEventArgs : EventArgs
		{
            private readonly Type _controlType;

            public MasterControlEventArgs(Type controlType) 
			{
                this._controlType = controlType;
			}

            public Type ControlType
			{
                get
				{
                    return _controlType; 
				}
			}
		}

        #endregion definitions

        #region vars

        private Type _controlType;

        #endregion vars

        #region constructors

        public MasterControlMessage()
        {
            // Null until the first non-null assignment, so the getter can return null before then.
            _controlType = null;
        }

        #endregion constructors

        #region events

		public event MasterControlChangedHandler masterControlChanged;

        #endregion events

        #region publics

        public System.Type ControlType
        {
            get
            {
                return _controlType; 
            }
            set
            {
                // Null is ignored, so once a type is set the property can never go back to null;
                // reassigning the same Type also raises nothing.
                if (value != null && _controlType != value)
                {
                    _controlType = value;

                    if (masterControlChanged != null)
                    {
                        // Handlers run synchronously on the setter's thread, after the field is
                        // updated.
                        MasterControlEventArgs e = new MasterControlEventArgs(_controlType);
                        masterControlChanged(this, e);
                    }
                }
            }
        }

        #endregion publics
    }
}
