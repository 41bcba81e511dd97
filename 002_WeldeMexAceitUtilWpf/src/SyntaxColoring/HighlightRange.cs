/*
 * Holds a span of text as a start offset and a length.
 */
using System;
namespace WeldeMex.Aceit.Util.Wpf.SyntaxColoring
{
    public class HighlightRange
    {
        public Int32 Start { get; set; }
        public Int32 Length { get; set; }
    }
}
