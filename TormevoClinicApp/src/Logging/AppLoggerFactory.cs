using Tormevo.Common.Logging;
using System;
using System.Diagnostics.CodeAnalysis;

namespace Tormevo.Clinic.App.Logging
{
    /// <summary>
    /// Singleton factory for creating loggers.
    /// </summary>
    [ExcludeFromCodeCoverage]
    public class AppLoggerFactory : ILoggerFactory
    {
        /// <summary>
        /// Build a new instance of a logger based on the type supplied
        /// </summary>
        /// <typeparam name="T">Type of class using the logger / for logging purposes</typeparam>
        /// <returns>ILogger for logging messages to storage</returns>
        public ILogger Build<T>()
        {
            // Each call returns a new NLogLogger named after the type's full name.
            return new NLogLogger(typeof(T));
        }

        /// <summary>
        /// Build a new instance of a logger based on the type supplied
        /// </summary>
        /// <param name="type">Type of class using the logger / for logging purposes</param>
        /// <returns>ILogger for logging messages to storage</returns>
        public ILogger Build(Type type)
        {
            // Same as Build<T>, for callers that only have a runtime Type, such as GetType().
            return new NLogLogger(type);
        }
    }
}
