namespace Tormevo.Common.Localization
{
    /// <summary>
    /// Source of the localized resources behind an <see cref="ILocalizationProvider"/>.
    /// No caller reads resources yet, so it declares no members.
    /// </summary>
    public interface IResourceManager
    {
    }
}
