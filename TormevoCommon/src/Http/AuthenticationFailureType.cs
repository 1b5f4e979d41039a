namespace Tormevo.Common.Http
{
    /// <summary>
    /// Why a web request was refused for its credentials: HTTP 401, HTTP 403, or otherwise.
    /// </summary>
    public enum AuthenticationFailureType
    {
        Unauthorized,
        Forbidden,
        Unknown
    }
}
