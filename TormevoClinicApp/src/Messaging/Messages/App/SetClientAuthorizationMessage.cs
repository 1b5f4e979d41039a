/*
 * Message carrying an Authorization object for the client, stored at construction and only
 * readable afterwards; null is accepted without a check.
 */
using Tormevo.Common.Http;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class SetClientAuthorizationMessage
    {
        private Authorization authorization;

        public SetClientAuthorizationMessage(Authorization authorization)
        {
            this.authorization = authorization;
        }

        public Authorization Authorization => authorization;
    }
}
