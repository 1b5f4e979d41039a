namespace Tormevo.Common.Localization
{
    /// <summary>
    /// A culture, named as in "en-US".
    /// </summary>
    public class Locale
    {
        public string Name { get; set; }
    }
}
