namespace Tormevo.Common.Configuration
{
    /// <summary>
    /// Reads and writes named settings.
    /// </summary>
    public interface IConfigurationManager
    {
        string GetSetting(string settingName);

        void SaveSetting(string settingName, string settingValue);
    }
}
