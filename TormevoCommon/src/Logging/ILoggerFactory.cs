using System;

namespace Tormevo.Common.Logging
{
    /// <summary>
    /// Builds loggers named after the type that logs.
    /// </summary>
    public interface ILoggerFactory
    {
        ILogger Build<T>();

        ILogger Build(Type type);
    }
}
