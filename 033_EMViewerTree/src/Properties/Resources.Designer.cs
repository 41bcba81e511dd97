namespace EMViewerTree.Properties
{
    /// <summary>The program's icon and picture and the default pane layout, read from Resources.resx.</summary>
    internal class Resources
    {
        private static System.Resources.ResourceManager resourceMan;

        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new System.Resources.ResourceManager("EMViewerTree.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static System.Drawing.Icon MainIcon
        {
            get { return (System.Drawing.Icon)ResourceManager.GetObject("MainIcon"); }
        }

        internal static System.Drawing.Bitmap TrueMapper
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("TrueMapper"); }
        }

        internal static string PriceTMWindowsLocation
        {
            get { return ResourceManager.GetString("PriceTMWindowsLocation"); }
        }
    }
}
