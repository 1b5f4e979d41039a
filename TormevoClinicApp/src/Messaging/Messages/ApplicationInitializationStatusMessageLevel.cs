/*
 * Severity levels attached to application initialization status messages.
 */
namespace Tormevo.Clinic.App.Messaging.Messages {
    public enum ApplicationInitializationStatusMessageLevel {
        Informational,
        Warning,
        Error,
        Notifcation
    }
}
