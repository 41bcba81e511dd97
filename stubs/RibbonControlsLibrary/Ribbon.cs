// Stand-in for RibbonControlsLibrary (not served): each ribbon control of Microsoft.Windows.Controls.Ribbon is the
// framework's own System.Windows.Controls.Ribbon control of the same name, which draws and behaves as the ribbon.
namespace Microsoft.Windows.Controls.Ribbon
{
    public class Ribbon : System.Windows.Controls.Ribbon.Ribbon { }
    public class RibbonTab : System.Windows.Controls.Ribbon.RibbonTab { }
    public class RibbonGroup : System.Windows.Controls.Ribbon.RibbonGroup { }
    public class RibbonButton : System.Windows.Controls.Ribbon.RibbonButton { }
    public class RibbonToggleButton : System.Windows.Controls.Ribbon.RibbonToggleButton { }
    public class RibbonSplitButton : System.Windows.Controls.Ribbon.RibbonSplitButton { }
    public class RibbonApplicationMenu : System.Windows.Controls.Ribbon.RibbonApplicationMenu { }
    public class RibbonApplicationMenuItem : System.Windows.Controls.Ribbon.RibbonApplicationMenuItem { }
    public class RibbonQuickAccessToolBar : System.Windows.Controls.Ribbon.RibbonQuickAccessToolBar { }
}
