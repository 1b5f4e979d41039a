/*
 * Reads settings from the application config file's appSettings through System.Configuration;
 * GetSetting returns null for an absent key, and SaveSetting always throws NotSupportedException.
 */
using System.Diagnostics.CodeAnalysis;
using Tormevo.Common.Configuration;

namespace Tormevo.Clinic.App.Configuration {
    [ExcludeFromCodeCoverage]
    public class AppConfigurationManager : IConfigurationManager {
        public string GetSetting(string settingName) {
            return System.Configuration.ConfigurationManager.AppSettings[settingName];
        }

        public void SaveSetting(string settingName, string settingValue) {
            throw new System.NotSupportedException();
        }
    }
}
