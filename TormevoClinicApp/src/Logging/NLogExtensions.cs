using Tormevo.Common.Logging;
using NLog;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using LogLevel = NLog.LogLevel;

namespace Tormevo.Clinic.App.Logging
{
    /// <summary>
    /// NLog specific extensions used internally by the <see cref="NLogLogger"/>.
    /// </summary>
    public static class NLogExtensions
    {
        /// <summary>
        /// Written as the username when neither the request context nor the message supplies one.
        /// </summary>
        private static readonly string anonymousUsername = "none";
        /// <summary>
        /// Creates an NLog LogEventInfo representation of the argument <see cref="LogMessage"/>.
        /// </summary>
        /// <param name="logMessage">the <see cref="LogMessage"/> to be converted.</param>
        /// <returns>an NLog LogEventInfo object containing custom attributes for logging.</returns>
        public static LogEventInfo ToLogEvent(this LogMessage logMessage)
        {
            var logEvent = new LogEventInfo();

            logEvent.Level = ToNLogLogLevel(logMessage.Level);
            logEvent.Message = logMessage.Description;

            // Parameters is set only when there are some, so the NLog event has no parameters for
            // a message without them.
            if (logMessage.Parameters != null && logMessage.Parameters.Any())
            {
                logEvent.Parameters = logMessage.Parameters.ToArray();
            }
            if (logMessage.HasException) logEvent.Exception = logMessage.Exception;
            logEvent.Properties["methodName"] = logMessage.MethodName;
            // Username precedence: request context first, then the message's own Username, then
            // "none". An empty string counts as absent at each step.
            logEvent.Properties["username"] =
            !string.IsNullOrEmpty(logMessage.RequestContext?.Username)
                ? logMessage.RequestContext?.Username
                : !string.IsNullOrEmpty(logMessage.Username)
                    ? logMessage.Username
                    : anonymousUsername;

            // userAccountId is added only when the request context has a non-empty UserId, so
            // layouts must handle the property being absent.
            if (!string.IsNullOrEmpty(logMessage.RequestContext?.UserId))
            {
                logEvent.Properties["userAccountId"] = logMessage.RequestContext.UserId;
            }

            return logEvent;
        }

        /// <summary>
        /// Converts native log levels into NLog levels.
        /// </summary>
        /// <param name="level">The native log level to convert.</param>
        /// <returns>an NLog log level.</returns>
        private static LogLevel ToNLogLogLevel(this Common.Logging.LogLevel level)
        {
            switch (level)
            {
                case Common.Logging.LogLevel.Trace:
                    return LogLevel.Trace;
                case Common.Logging.LogLevel.Debug:
                    return LogLevel.Debug;
                case Common.Logging.LogLevel.Info:
                    return LogLevel.Info;
                case Common.Logging.LogLevel.Warn:
                    return LogLevel.Warn;
                case Common.Logging.LogLevel.Error:
                    return LogLevel.Error;
                case Common.Logging.LogLevel.Fatal:
                    return LogLevel.Fatal;
                default:
                    break;
            }

            // Any level with no matching case is logged at Debug.
            return LogLevel.Debug;
        }
    }
}
