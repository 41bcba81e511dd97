using System.Drawing;

namespace TPDotNetDll.Output
{
    /// <summary>The size and position of a form, as kept in the options.</summary>
    public class FormSizeAndPosition
    {
        public Point Position { get; set; }
        public Size Size { get; set; }
    }
}
