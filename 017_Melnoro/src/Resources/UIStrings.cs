namespace Melnoro.PlugIn.ComponentModel
{
    /// <summary>The validation messages of the plug-in's property grids.</summary>
    public static class UIStrings
    {
        public const string VariableOrEquation = "Enter a variable or an equation";
        public const string ModelCenterVariableDoesNotExist = "The variable does not exist";
        public const string LinkIsNotAllowed = "This link is not allowed";
        public const string EquationIsNotAllowed = "This equation is not allowed";
        public const string ValueTypeIsNotCompatible = "The value type is not compatible";
        public const string ValueTypeIsNotCompatible2 = "The value type is not compatible with a variable of type {0}";
        public const string VariableMustBeAnInput = "The variable must be an input";
        public const string VariableMustBeArrayOrSlice = "The variable must be an array or an array slice";
        public const string ConditionProperReturnValue = "The condition must return true or false";
        public const string ConditionCurrentReturnValue = "It returns {0}";
    }
}

namespace Melnoro.PlugIn.Forms
{
    using System.Drawing;

    /// <summary>The forms' images.</summary>
    public static class Images
    {
        /// <summary>An empty 16 x 16 icon, for forms that show none.</summary>
        public static Icon blank
        {
            get { return Icon.FromHandle(new Bitmap(16, 16).GetHicon()); }
        }
    }
}
