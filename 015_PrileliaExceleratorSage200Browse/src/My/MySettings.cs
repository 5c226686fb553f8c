namespace Prilelia.Excelerator.Sage200.Browses.My
{
    /// <summary>
    /// The part's settings class that My.Settings (MySettingsProperty) returns; it holds no
    /// settings.
    /// </summary>
    internal sealed class MySettings : global::System.Configuration.ApplicationSettingsBase
    {
        internal static MySettings Default { get; } = (MySettings)Synchronized(new MySettings());
    }
}
