/*
 * Permission request sent through the messenger. Each instance gets a new GUID, which an outcome
 * message can carry back so the reply can be matched to this request. Source and request type are
 * fixed at construction.
 */
using System;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class PermissionRequestMessage
    {
        private Guid id = Guid.NewGuid();
        private readonly string source;
        private readonly PermissionRequestType requestType = PermissionRequestType.Unknown;


        public PermissionRequestMessage(string source, PermissionRequestType requestType)
        {
            this.source = source;
            this.requestType = requestType;
        }

        public Guid Id => id;
        public string Source => source;
        public PermissionRequestType RequestType => requestType;
    }
}
