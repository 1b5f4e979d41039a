namespace Tormevo.Common.Logging
{
    /// <summary>
    /// Writes <see cref="LogMessage"/>s to the log storage of the application.
    /// </summary>
    public interface ILogger
    {
        void Log(LogMessage logMessage);

        /// <summary>
        /// Lets callers skip building messages that would not be written at trace level.
        /// </summary>
        bool TraceIsEnabled { get; }
    }
}
