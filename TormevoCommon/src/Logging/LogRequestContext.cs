namespace Tormevo.Common.Logging
{
    /// <summary>
    /// The user on whose behalf a logged action runs.
    /// </summary>
    public class LogRequestContext
    {
        public string Username { get; set; }

        public string UserId { get; set; }
    }
}
