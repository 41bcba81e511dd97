/*
 * Provides color blending and a fixed palette as static members. Mix blends two colors channel by
 * channel, and Avg calls it. Some role properties such as Link and ModifiedText return other
 * palette properties, so changing a base color also changes them. Each call builds a new opaque
 * Color.
 */
using System.Drawing;

namespace Melnoro.PlugIn.Forms
{
    public class LANVEMEXColor
    {
        /// <summary>
        /// Moves each of R, G and B linearly from c1 toward c2 by percent, where 0 gives c1 and 1
        /// gives c2. Alpha is not carried over. A percent outside 0 to 1 can push a channel past
        /// 0..255, which Color.FromArgb rejects with an ArgumentException.
        /// </summary>
        public static Color Mix(Color c1, Color c2, double percent)
        {
            int r1= c1.R;
            int r2 =c2.R;
            // Convert.ToInt32 rounds ties to even: r1 = 0, r2 = 255 and percent = 0.5 give 127.5,
            // which becomes 128.
            int r = System.Convert.ToInt32(r1 + (r2 - r1) * percent);
            int g1 = c1.G;
            int g2 = c2.G;
            int g = System.Convert.ToInt32(g1 + (g2 - g1) * percent);
            int b1 = c1.B;
            int b2 = c2.B;
            int b = System.Convert.ToInt32(b1 + (b2 - b1) * percent);
            return Color.FromArgb(r, g, b);
        }

        public static Color Avg(Color c1, Color c2)
        {
            return Mix(c1, c2, 0.5);
        }

        public static Color Invert(Color c)
        {
           // Each channel becomes 255 minus itself, so 200 gives 55; alpha from c is dropped.
           return Color.FromArgb(255 - c.R, 255 - c.G, 255 - c.B);
        }

        public static Color Red { get { return Color.FromArgb(255, 0, 0); } }
        public static Color Green { get { return Color.FromArgb(0, 255, 0); } }
        public static Color Blue { get { return Color.FromArgb(0, 0, 255); } }
        
        public static Color DarkRed { get { return Color.FromArgb(128, 0, 0); } }
        public static Color DarkGreen { get { return Color.FromArgb(0, 128, 0); } }
        public static Color DarkBlue { get { return Color.FromArgb(0, 0, 128); } }
    
        public static Color White { get { return Color.FromArgb(255, 255, 255); } }
        public static Color LightBlue { get { return Color.FromArgb(220, 220, 255); } }
        public static Color LightGray { get { return Color.FromArgb(192, 192, 192); } }
        public static Color Gray { get { return Color.FromArgb(128, 128, 128); } }
        public static Color DarkGray { get { return Color.FromArgb(64, 64, 64); } }
        public static Color Black { get { return Color.FromArgb(0, 0, 0); } }
       
        public static Color Purple { get { return Color.FromArgb(128, 0, 128); } }
        public static Color Cyan { get { return Color.FromArgb(0, 255, 255); } }
        public static Color Magenta { get { return Color.FromArgb(255, 0, 255); } }
        public static Color Yellow { get { return Color.FromArgb(255, 255, 0); } }
        public static Color DarkYellow { get { return Color.FromArgb(255, 204, 0); } }
        
        /// <summary>
        /// Colors from here on are tied to particular uses, and several reuse a base entry above.
        /// </summary>
        public static Color AnalysisViewBackground { get { return Color.FromArgb(176, 182, 240); } }
        public static Color Background { get { return Color.FromArgb(236, 233, 216); } }
        public static Color Link { get { return Black; } }
        public static Color SyspendedLink { get { return Gray; } }
        public static Color SuspendedText { get { return Gray; } }
        public static Color ModifiedText { get { return Blue; } }
        public static Color InvalidText { get { return LightGray; } }
        public static Color InputText { get { return DarkGreen; } }
        public static Color OutputText { get { return Black; } }
        public static Color Drop { get { return Color.FromArgb(155, 255, 255); } }
        public static Color BlueText { get { return Color.FromArgb(0, 70, 213); } }
        public static Color SelectedCellBackground { get { return Color.FromArgb(204, 229, 255); } }

        /// <summary>
        /// Holds no instance state; every method and property above is static.
        /// </summary>
        public LANVEMEXColor()
        {
        }
    }
}
