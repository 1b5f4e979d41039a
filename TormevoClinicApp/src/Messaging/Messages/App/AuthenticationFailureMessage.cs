/*
 * Mutable message carrying an authentication failure type and the URL involved.
 */
using Tormevo.Common.Http;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class AuthenticationFailureMessage
    {
        public AuthenticationFailureType FailureType { get; set; }

        public string Url { get; set; }
    }
}
