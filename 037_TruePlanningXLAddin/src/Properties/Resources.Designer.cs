namespace TruePlanningXLAddin.Properties {
    // The add-in's images (ribbon buttons), from Properties/Resources.resx.
    internal class Resources {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (resourceMan == null) {
                    resourceMan = new global::System.Resources.ResourceManager("TruePlanningXLAddin.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap TruePlanner1 {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("TruePlanner1"); }
        }

        internal static global::System.Drawing.Bitmap FindingsIcon {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("FindingsIcon"); }
        }

        internal static global::System.Drawing.Bitmap Filter {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Filter"); }
        }
    }
}
