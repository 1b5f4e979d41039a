/*
 * Messenger payload shaped like the initialization-completed message: a local timestamp taken in
 * the constructor plus a mutable string dictionary that starts empty.
 */
using System;
using System.Collections.Generic;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class ApplicationInitializationUseNORTARIAMessage
    {
        private DateTimeOffset timestamp;
        private Dictionary<string, string> data = new Dictionary<string, string>();

        public ApplicationInitializationUseNORTARIAMessage()
        {
            timestamp = DateTimeOffset.Now;
        }

        public DateTimeOffset Timestamp => timestamp;
        public Dictionary<string, string> Data => data;
    }
}
