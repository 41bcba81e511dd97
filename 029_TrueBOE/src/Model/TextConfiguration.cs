/*
 * Text formatting settings: font size, bold flag, Word style name and paragraph alignment. The
 * defaults are 12 pt, not bold, "Normal" and left-aligned. The copy constructor copies each field,
 * and IsHeadingStyle reports whether the style is one of Word's built-in heading names.
 */
using Microsoft.Office.Interop.Word;

namespace TrueBOE.Model
{
    public class TextConfiguration
    {
        public int FontSize { get; set; }

        /// <summary>
        /// Stored as an int, not a bool; the default is 0.
        /// </summary>
        public int Bold { get; set; }

        public string HeadingStyle { get; set; }

		public WdParagraphAlignment Alignment { get; set; }

		public TextConfiguration()
        {
            FontSize = 12;
            Bold = 0;
            HeadingStyle = "Normal";
			Alignment = WdParagraphAlignment.wdAlignParagraphLeft;
        }

        public TextConfiguration(int fontSize, int bold, string styleName, WdParagraphAlignment alignment = WdParagraphAlignment.wdAlignParagraphLeft)
        {
            FontSize = fontSize;
            Bold = bold;
            HeadingStyle = styleName;
			Alignment = alignment;
        }

        /// <summary>
        /// The argument must not be null, because its fields are read directly.
        /// </summary>
        public TextConfiguration(TextConfiguration textConfiguration)
        {
            FontSize = textConfiguration.FontSize;
            Bold = textConfiguration.Bold;
            HeadingStyle = textConfiguration.HeadingStyle;
			Alignment = textConfiguration.Alignment;
        }

        /// <summary>
        /// The match is exact and case-sensitive against "Heading 1" to "Heading 9". For example,
        /// "heading 1", "Heading 10" and a null style all return false.
        /// </summary>
        public bool IsHeadingStyle()
        {
            if ((HeadingStyle == "Heading 1") ||
               (HeadingStyle == "Heading 2") ||
               (HeadingStyle == "Heading 3") ||
               (HeadingStyle == "Heading 4") ||
               (HeadingStyle == "Heading 5") ||
               (HeadingStyle == "Heading 6") ||
               (HeadingStyle == "Heading 7") ||
               (HeadingStyle == "Heading 8") ||
               (HeadingStyle == "Heading 9"))
            {
                return true;
            }

            return false;
        }
    }
}
