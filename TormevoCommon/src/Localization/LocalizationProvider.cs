namespace Tormevo.Common.Localization
{
    /// <summary>
    /// Localizes from the resources of <see cref="IResourceManager"/> in the locale that
    /// <see cref="ILocaleProvider"/> gives.
    /// </summary>
    public class LocalizationProvider : ILocalizationProvider
    {
        private readonly ILocaleProvider localeProvider;
        private readonly IResourceManager resourceManager;

        public LocalizationProvider(ILocaleProvider localeProvider, IResourceManager resourceManager)
        {
            this.localeProvider = localeProvider;
            this.resourceManager = resourceManager;
        }
    }
}
