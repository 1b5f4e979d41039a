/*
 * Sent by the startup service once initialization succeeds, this message records the local time at
 * construction and exposes a mutable string dictionary that starts empty.
 */
using System;
using System.Collections.Generic;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class ApplicationInitializationCompletedMessage
    {
        private DateTimeOffset timestamp;
        private Dictionary<string, string> data = new Dictionary<string, string>();

        public ApplicationInitializationCompletedMessage()
        {
            timestamp = DateTimeOffset.Now;
        }

        public DateTimeOffset Timestamp => timestamp;
        public Dictionary<string, string> Data => data;
    }
}
