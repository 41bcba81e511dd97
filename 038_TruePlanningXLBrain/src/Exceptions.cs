using System;

namespace TruePlanningXLBrain
{
    /// <summary>
    /// Thrown when the workbook's inputs or metrics don't pass validation; the view model catches
    /// it and leaves the project as it was.
    /// </summary>
    public class InputValidationException : Exception
    {
        public InputValidationException(string message) : base(message) { }
    }

    /// <summary>
    /// Thrown when the add-in is asked for something the project's state doesn't allow.
    /// </summary>
    public class TPXLException : Exception
    {
        public TPXLException(string message) : base(message) { }
    }
}
