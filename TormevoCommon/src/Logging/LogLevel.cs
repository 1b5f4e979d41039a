namespace Tormevo.Common.Logging
{
    /// <summary>
    /// Severity of a <see cref="LogMessage"/>. Diagnostic and Information are other names for
    /// Trace and Info.
    /// </summary>
    public enum LogLevel
    {
        Trace,
        Debug,
        Info,
        Warn,
        Error,
        Fatal,
        Diagnostic = Trace,
        Information = Info
    }
}
