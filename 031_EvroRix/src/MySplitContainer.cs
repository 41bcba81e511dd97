using System.CodeDom;
using System.Windows.Forms;

namespace EvroRix
{
    public class MySplitContainer : SplitContainer
    {
        protected override void WndProc(ref Message msg)
        {
            // Base handling sets the splitter cursor first, so the swap to resize arrows has to
            // come after it.
            base.WndProc(ref msg);

            if (Cursor.Current == Cursors.HSplit)  // Vertical Splitter
            {
                Cursor.Current = Cursors.SizeNS;
            }
            else if (Cursor.Current == Cursors.VSplit)  // Horizontal Splitter
            {
                Cursor.Current = Cursors.SizeWE;
            }
        }
    }
}
