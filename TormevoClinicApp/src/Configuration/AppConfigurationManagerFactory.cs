/*
 * Factory whose Build creates a new AppConfigurationManager on every call, giving callers
 * app-config settings behind the interface.
 */
using System.Diagnostics.CodeAnalysis;
using Tormevo.Common.Configuration;
using System.Configuration;

namespace Tormevo.Clinic.App.Configuration {
    [ExcludeFromCodeCoverage]
    public class AppConfigurationManagerFactory : IConfigurationManagerFactory {
        public IConfigurationManager Build() {
            return new AppConfigurationManager();
        }
    }
}
