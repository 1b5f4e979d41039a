namespace Tormevo.Common.Localization
{
    /// <summary>
    /// Tells which locale the application shows its text in.
    /// </summary>
    public interface ILocaleProvider
    {
        Locale GetLocale();
    }
}
