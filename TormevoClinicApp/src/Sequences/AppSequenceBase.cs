/*
 * Base for app sequences. It gives each subclass a logger built for its concrete type, a
 * per-instance stopwatch for timing, and overloads that log an exception with a description chosen
 * by exception type. Timing needs StartTimer to be called before LogExecutionTime.
 */
using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using Tormevo.Common.Logging;

namespace Tormevo.Clinic.App.Sequences
{
    [ExcludeFromCodeCoverage]
    public abstract class AppSequenceBase
    {
        private readonly ILogger logger;

        private Stopwatch stopwatch = new Stopwatch();

        public AppSequenceBase(ILoggerFactory loggerFactory)
        {
            logger = loggerFactory.Build(GetType());
        }

        protected void StartTimer()
        {
            // Only a running stopwatch is reset. Once LogExecutionTime has stopped it, Start
            // resumes counting, so a second timed run reports the total of both runs.
            if (stopwatch.IsRunning) stopwatch.Reset();

            stopwatch.Start();
        }

        protected void LogExecutionTime()
        {
            stopwatch.Stop();
            logger.Log(new LogMessage().ForMethod("LogExecutionTime").WithLevel(LogLevel.Diagnostic).WithDescription($"Completed in {stopwatch.ElapsedMilliseconds}ms"));
            
        }

        /// <summary>
        /// The overload is chosen by the static type of ex, so an ArgumentNullException held in a
        /// variable typed Exception gets this generic text.
        /// </summary>
        protected void LogException(ILogger logger, Exception ex, string methodName)
        {
            logger.Log(new LogMessage().ForMethod(methodName).WithException(ex).WithDescription("An exception occurred"));
        }

        protected void LogException(ILogger logger, ArgumentException ex, string methodName)
        {
            logger.Log(new LogMessage().ForMethod(methodName).WithException(ex).WithDescription("An argument exception occurred"));
        }

        protected void LogException(ILogger logger, ArgumentOutOfRangeException ex, string methodName)
        {
            logger.Log(new LogMessage().ForMethod(methodName).WithException(ex).WithDescription("An argument out of range exception occurred"));
        }

        protected void LogException(ILogger logger, ArgumentNullException ex, string methodName)
        {
            logger.Log(new LogMessage().ForMethod(methodName).WithException(ex).WithDescription("A null argument exception occurred"));
        }
    }
}
