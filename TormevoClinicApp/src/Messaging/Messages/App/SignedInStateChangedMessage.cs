/*
 * Announces a sign-in state change together with the Authorization in effect. Each instance gets
 * its own GUID, so receivers can tell repeated messages apart even when the state and
 * authorization match.
 */
using System;
using Tormevo.Common.Http;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class SignedInStateChangedMessage
    {
        private bool isSignedIn;
        private Authorization authorization;
        private Guid uniqueIdentifier = Guid.NewGuid();

        public SignedInStateChangedMessage(bool isSignedIn, Authorization authorization)
        {
            this.isSignedIn = isSignedIn;
            this.authorization = authorization;
        }

        public Guid UniqueIdentifer => uniqueIdentifier;
        public bool IsSignedIn => isSignedIn;
        public Authorization Authorization => authorization;
    }
}
