namespace Melnoro.Resources
{
    /// <summary>
    /// The framework's message texts. $CAD stands for the tool's name and %s for an argument
    /// (see Melnoro.CAD.PHXCADStrings.form).
    /// </summary>
    public static class PHXCADStrings
    {
        public const string CAUSE = "\nCause:";
        public const string ERR_BOUNDS_NOT_SUPPORTED = "Bounds are not supported for %s variables";
        public const string ERR_DISPLAY_VAR = "Could not display the variables.\n";
        public const string ERR_GENERAL = "Error";
        public const string ERR_GET_VALUE = "Could not get the value of %s from $CAD";
        public const string ERR_INVALID_BOUNDS = "Invalid bound %s for a %s variable";
        public const string ERR_LOAD_FILE = "Could not load %s in $CAD";
        public const string ERR_MACRO = "Could not run the macro";
        public const string ERR_MACRO_REASON = "$CAD does not support macros";
        public const string ERR_NOT_CONNECTED = "Not connected to";
        public const string ERR_NO_FILE_LOADED = "No file is loaded in $CAD";
        public const string ERR_NO_FILE_SPECIFIED = "No $CAD file specified";
        public const string ERR_NO_LICENSE = "No license available for $CAD";
        public const string ERR_NO_VAR_SPECIFIED = "No variables specified";
        public const string ERR_PLUGIN_TITLE = "Plug-in error";
        public const string ERR_QUERY = "Could not list the variables of $CAD";
        public const string ERR_REGENERATE = "Could not regenerate the $CAD model";
        public const string ERR_REMOTE_SERVICE = "The remote $CAD service on %s could not start $CAD";
        public const string ERR_RUN_MACRO = "Could not run the macro %s in $CAD";
        public const string ERR_SET_VALUE = "Could not set the value of %s in $CAD";
        public const string ERR_START = "Could not start $CAD";
        public const string MACRO = "Macro:";
        public const string NO_FILE = "The file does not exist";
        public const string QUERY_VARIABLE_DIALOG = "No variables are selected. Close anyway?";
        public const string REASON = "Reason:";
        public const string WARNING = "Warning";
    }
}
