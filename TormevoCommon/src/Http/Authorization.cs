namespace Tormevo.Common.Http
{
    /// <summary>
    /// The authorization that signing in gives the HTTP client (carried by the sign-in messages).
    /// Nothing reads it yet, so it declares no members.
    /// </summary>
    public class Authorization
    {
    }
}
