// The viewer's user settings, which are in no folder: window size and place, and the last folder opened.
using System.Configuration;
using System.Drawing;

namespace FreeTextView.Properties
{
    internal sealed class Settings : ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [UserScopedSetting, DefaultSettingValue("0, 0")]
        public Size FormSize { get => (Size)this["FormSize"]; set => this["FormSize"] = value; }

        [UserScopedSetting, DefaultSettingValue("50, 50")]
        public Point FormLocation { get => (Point)this["FormLocation"]; set => this["FormLocation"] = value; }

        [UserScopedSetting, DefaultSettingValue("")]
        public string LastDir { get => (string)this["LastDir"]; set => this["LastDir"] = value; }
    }
}
