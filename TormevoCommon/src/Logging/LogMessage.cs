using System;
using System.Collections.Generic;

namespace Tormevo.Common.Logging
{
    /// <summary>
    /// One log entry, built fluently: new LogMessage().ForMethod(..).WithDescription(..).
    /// The level is Debug unless set; adding an exception raises it to Error.
    /// </summary>
    public class LogMessage
    {
        public string MethodName { get; private set; }

        public string Description { get; private set; }

        public LogLevel Level { get; private set; } = LogLevel.Debug;

        public Exception Exception { get; private set; }

        public bool HasException => Exception != null;

        /// <summary>
        /// Format arguments for the description.
        /// </summary>
        public IList<object> Parameters { get; set; }

        public string Username { get; set; }

        public LogRequestContext RequestContext { get; set; }

        public LogMessage ForMethod(string methodName)
        {
            MethodName = methodName;
            return this;
        }

        public LogMessage WithDescription(string description)
        {
            Description = description;
            return this;
        }

        public LogMessage WithLevel(LogLevel level)
        {
            Level = level;
            return this;
        }

        public LogMessage WithException(Exception exception)
        {
            Exception = exception;
            if (exception != null && Level < LogLevel.Error) Level = LogLevel.Error;
            return this;
        }
    }
}
