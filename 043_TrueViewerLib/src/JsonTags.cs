/*
 * Defines string constants for a top-level key and a set of branch keys, so code that builds or
 * reads the JSON data shares one spelling of each.
 */
namespace TrueViewerLib
{
    public class JsonTags
    {
        public const string JT_Top = "TPData";

        //branches
        public const string JT_Command = "command";
        public const string JT_Row = "r";
        public const string JT_Column = "c";
        public const string JT_Value = "v";
        public const string JT_Error = "error";
        public const string JT_Data = "data";
        public const string JT_TPFiles = "tpfiles";
    }
}
