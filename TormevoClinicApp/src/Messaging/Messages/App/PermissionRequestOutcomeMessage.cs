/*
 * Reply to a permission request, carrying the request's Id, the request type and the outcome. The
 * Unknown initializers are always replaced, because the only constructor assigns every field.
 */
using System;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class PermissionRequestOutcomeMessage
    {
        private readonly Guid id;
        private readonly PermissionRequestType requestType = PermissionRequestType.Unknown;
        private readonly PermissionOutcome outcome = PermissionOutcome.Unknown;

        public PermissionRequestOutcomeMessage(Guid id, PermissionRequestType requestType, PermissionOutcome outcome)
        {
            this.id = id;
            this.requestType = requestType;
            this.outcome = outcome;
        }

        public Guid Id => id;
        public PermissionRequestType RequestType => requestType;
        public PermissionOutcome Outcome => outcome;
    }
}
