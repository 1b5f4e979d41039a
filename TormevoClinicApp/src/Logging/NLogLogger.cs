/*
 * Wraps an NLog logger named after a type's full name and forwards each shared LogMessage to it.
 * Log converts the message to an NLog event through ToLogEvent, stamps it with this logger's name
 * and writes it; the level checks and Name read straight from the wrapped logger.
 */
using Tormevo.Common.Logging;
using NLog;
using System;
using System.Diagnostics.CodeAnalysis;

namespace Tormevo.Clinic.App.Logging
{
    /// <summary>
    /// Injectable NLog logger.
    /// </summary>
    [ExcludeFromCodeCoverage]
    public class NLogLogger : Common.Logging.ILogger
    {
        private readonly Logger logger;

        /// <summary>
        /// Initializes local class state.
        /// </summary>
        public NLogLogger(Type objectType)
        {
            logger = LogManager.GetLogger(objectType.FullName);
        }

        /// <summary>
        /// Logs the <see cref="LogMessage"/> using NLog.
        /// </summary>
        /// <param name="logMessage">the logmessage to log.</param>
        public void Log(LogMessage logMessage)
        {
            var eventInfo = logMessage.ToLogEvent();
            // ToLogEvent leaves LoggerName unset, so it is set here; without it the event would
            // not carry this class's logger name.
            eventInfo.LoggerName = logger.Name;
            logger.Log(eventInfo);

            // ToLogEvent has already attached the exception to the event; this writes it again as
            // a separate Error-level entry.
            if (logMessage.HasException) logger.Error(logMessage.Exception);
        }

        /// <inheritdoc />
        public bool TraceIsEnabled
        {
            get { return logger.IsTraceEnabled; }
        }

        /// <inheritdoc />
        public bool DebugIsEnabled
        {
            get { return logger.IsDebugEnabled; }
        }

        /// <inheritdoc />
        public bool InfoIsEnabled
        {
            get { return logger.IsInfoEnabled; }
        }

        /// <inheritdoc />
        public bool WarnIsEnabled
        {
            get { return logger.IsWarnEnabled; }
        }

        /// <inheritdoc />
        public bool ErrorIsEnabled
        {
            get { return logger.IsErrorEnabled; }
        }

        /// <inheritdoc />
        public bool FatalIsEnabled
        {
            get { return logger.IsFatalEnabled; }
        }

        /// <inheritdoc />
        public string Name
        {
            get { return logger.Name;  }
        }
    }
}
