using System;

namespace Tormevo.Common.Sequences
{
    /// <summary>
    /// Outcome of a sequence: Completed when it ran through, Failed (with the exception) when it
    /// did not. A new result is neither.
    /// </summary>
    public class SequenceResult
    {
        public bool Completed { get; set; }

        public bool Failed { get; private set; }

        public Exception Exception { get; private set; }

        public void FailedWithException(Exception exception)
        {
            Completed = false;
            Failed = true;
            Exception = exception;
        }
    }
}
