/*
 * Results a permission request can report, including Deferred and Unknown.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App {
    public enum PermissionOutcome {
        Granted,
        Denied,
        Deferred,
        Unknown
    }
}
