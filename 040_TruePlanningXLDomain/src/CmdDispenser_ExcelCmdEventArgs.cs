using System;


namespace TruePlanningXLDomain
{
    /// <summary>
    /// Handles the Excel command dispenser event arguments.
    /// </summary>
    public class CmdDispenser_ExcelCmdEventArgs : EventArgs
    {
        /// <summary>
        /// My sheet info
        /// </summary>
        public ExcelSheetInfo mySI;

        /// <summary>
        /// Initializes a new instance of the <see cref="CmdDispenser_ExcelCmdEventArgs"/> class.
        /// </summary>
        /// <param name="inSI">Data structure describing the data to be used in the Excel finding sheets.</param>
        public CmdDispenser_ExcelCmdEventArgs(ExcelSheetInfo inSI)
        {
            // The sheet info is passed by reference, so a handler that changes mySI changes the
            // sender's object.
            mySI = inSI;
        }
    }
}
