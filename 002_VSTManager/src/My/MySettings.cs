using System.Configuration;

namespace VSTManager.My
{
    /// <summary>
    /// The library's settings class behind My.Settings; it holds no settings.
    /// </summary>
    internal sealed class MySettings : ApplicationSettingsBase
    {
        internal static MySettings Default { get; } = (MySettings)Synchronized(new MySettings());
    }
}
