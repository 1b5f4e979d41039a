/*
 * Supplies a fixed en-US locale; every call returns a new Locale instance.
 */
using Tormevo.Common.Localization;

namespace Tormevo.Clinic.App.Localization {
    public class AppLocaleProvider : ILocaleProvider {
        public Locale GetLocale() {
            return new Locale { Name = "en-US" };
        }
    }
}
