using System.Configuration;

namespace Prilelia.Excelerator.UI.Properties
{
    /// <summary>
    /// The user's settings of this part: the download option last chosen.
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [UserScopedSetting]
        [DefaultSettingValue("")]
        public string DefaultDownloadOption
        {
            get => (string)this[nameof(DefaultDownloadOption)];
            set => this[nameof(DefaultDownloadOption)] = value;
        }
    }
}
