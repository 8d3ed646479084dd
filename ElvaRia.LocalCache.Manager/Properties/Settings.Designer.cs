namespace ElvaRia.LocalCache.Manager.Properties
{
    /// <summary>
    /// The program's settings (app.config).
    /// </summary>
    internal sealed partial class Settings : System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)System.Configuration.ApplicationSettingsBase.Synchronized(new Settings());

        public static Settings Default { get { return defaultInstance; } }

        /// <summary>How many videos download at once.</summary>
        [System.Configuration.ApplicationScopedSetting()]
        [System.Configuration.DefaultSettingValue("2")]
        public int MaximumDownloader { get { return (int)this["MaximumDownloader"]; } }
    }
}
