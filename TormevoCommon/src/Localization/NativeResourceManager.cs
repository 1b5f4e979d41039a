namespace Tormevo.Common.Localization
{
    /// <summary>
    /// The resource manager of the application's own (embedded) resources.
    /// </summary>
    public class NativeResourceManager : IResourceManager
    {
    }
}
