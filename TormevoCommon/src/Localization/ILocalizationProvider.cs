namespace Tormevo.Common.Localization
{
    /// <summary>
    /// Gives view models their localized text. No caller asks for text yet, so it declares no
    /// members.
    /// </summary>
    public interface ILocalizationProvider
    {
    }
}
