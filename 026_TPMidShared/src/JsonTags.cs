/*
 * Holds the property names of the message envelope and of each grid cell, written and read by
 * JsonTools.
 */
namespace TPMidShared
{
    public class JsonTags
    {
        public const string JT_Column = "c";
        public const string JT_Command = "command";
        public const string JT_Data = "data";
        public const string JT_Error = "error";
        public const string JT_Row = "r";
        public const string JT_Top = "TPData";
        public const string JT_Value = "v";
    }
}
