/*
 * Checks the App's logger adapter over NLog: each test routes this class's logger into an
 * in-memory target whose layout writes one event as one line of pipe-separated fields, then reads
 * those lines back. xUnit builds a new instance for each test, so every test starts with an empty
 * target and a fresh configuration.
 */
using System;
using NLog;
using NLog.Config;
using NLog.Targets;
using Tormevo.Clinic.App.Logging;
using Tormevo.Common.Logging;
using Xunit;
using LogLevel = Tormevo.Common.Logging.LogLevel;

namespace Tormevo.Clinic.App.Tests
{
    public class LoggingTests
    {
        /// <summary>
        /// Fields in order: level, logger, methodName, username, userAccountId, message, exception
        /// message; Fields() below picks them by position, so username is field 3.
        /// </summary>
        private readonly MemoryTarget target = new MemoryTarget
        {
            Layout = "${level}|${logger}|${event-properties:methodName}|${event-properties:username}|${event-properties:userAccountId}|${message}|${exception:format=message}"
        };

        private readonly Common.Logging.ILogger logger;

        public LoggingTests()
        {
            // Only this class's logger is routed to the memory target, so other tests' logging
            // does not show here.
            var config = new LoggingConfiguration();
            config.AddRule(NLog.LogLevel.Trace, NLog.LogLevel.Fatal, target, typeof(LoggingTests).FullName);
            LogManager.Configuration = config;
            logger = new AppLoggerFactory().Build<LoggingTests>();
        }

        [Fact]
        public void A_message_is_written_through_NLog_with_its_method_and_level()
        {
            Assert.True(logger.TraceIsEnabled);

            logger.Log(new LogMessage().ForMethod("Send").WithLevel(LogLevel.Diagnostic).WithDescription("sending"));

            // Diagnostic is written at NLog's Trace level; with no user given, username reads none
            // while the account id and exception stay empty.
            Assert.Equal($"Trace|{typeof(LoggingTests).FullName}|Send|none||sending|", Assert.Single(target.Logs));
        }

        [Fact]
        public void The_request_context_user_comes_before_the_message_user()
        {
            logger.Log(new LogMessage { Username = "msg", RequestContext = new LogRequestContext { Username = "ctx", UserId = "42" } }.WithLevel(LogLevel.Info).WithDescription("a"));
            logger.Log(new LogMessage { Username = "msg", RequestContext = new LogRequestContext() }.WithLevel(LogLevel.Info).WithDescription("b"));

            // The first message's context supplies ctx and 42; the second context is empty, so the
            // message's own msg is used with no account id.
            Assert.Equal(new[] { "ctx|42", "msg|" }, new[] { Fields(target.Logs[0], 3, 2), Fields(target.Logs[1], 3, 2) });
        }

        [Fact]
        public void A_message_with_an_exception_is_logged_as_an_error_and_then_the_exception_alone()
        {
            // No level is given, yet the first line is at Error with the description and exception
            // message, and a second Error line then carries the exception alone.
            logger.Log(new LogMessage().ForMethod("Startup").WithDescription("failed").WithException(new InvalidOperationException("boom")));

            Assert.Equal(2, target.Logs.Count);
            Assert.StartsWith("Error|", target.Logs[0]);
            Assert.EndsWith("|failed|boom", target.Logs[0]);
            Assert.StartsWith("Error|", target.Logs[1]);
            Assert.EndsWith("|boom", target.Logs[1]);
        }

        /// <summary>
        /// Splits on '|' and rejoins count fields from start; for "Info|L|m|ctx|42|a|",
        /// Fields(line, 3, 2) gives "ctx|42".
        /// </summary>
        private static string Fields(string line, int start, int count) => string.Join("|", line.Split('|'), start, count);
    }
}
