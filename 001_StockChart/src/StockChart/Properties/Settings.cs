using System.Configuration;

namespace StockChart.Properties
{
    /// <summary>
    /// StockChart's settings: the port on which the terminal listens on 127.0.0.1, read from
    /// StockChart.exe.config (App.config); the default applies when the file lacks it.
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get
            {
                return defaultInstance;
            }
        }

        [ApplicationScopedSetting]
        [DefaultSettingValue("12000")]
        public int TerminalPort
        {
            get
            {
                return (int)this["TerminalPort"];
            }
        }
    }
}
