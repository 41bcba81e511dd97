namespace EMViewerTree.Properties
{
    /// <summary>The user's toggles (zero-cost activities, grid updates, log), kept between runs.</summary>
    internal sealed class Settings : System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default { get { return defaultInstance; } }

        [System.Configuration.UserScopedSetting]
        [System.Configuration.DefaultSettingValue("false")]
        public string ShowZeroActs
        {
            get { return (string)this["ShowZeroActs"]; }
            set { this["ShowZeroActs"] = value; }
        }

        [System.Configuration.UserScopedSetting]
        [System.Configuration.DefaultSettingValue("false")]
        public string SuspendGridUpdate
        {
            get { return (string)this["SuspendGridUpdate"]; }
            set { this["SuspendGridUpdate"] = value; }
        }

        [System.Configuration.UserScopedSetting]
        [System.Configuration.DefaultSettingValue("false")]
        public string Log
        {
            get { return (string)this["Log"]; }
            set { this["Log"] = value; }
        }
    }
}
