/*
 * Service endpoints, each mapped by StringValue to its service name string.
 */
using Tormevo.Common.Enumerations;

namespace Tormevo.Clinic.App.Services {
    public enum ServiceEndpoints {
        [StringValue("VersioningService")]
        Versioning
    }
}
