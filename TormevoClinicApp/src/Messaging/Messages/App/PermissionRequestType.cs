/*
 * Kinds of device permission the app can request, plus Unknown.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App {
    public enum PermissionRequestType {
        Notifications,
        Microphone,
        Camera,
        Location,
        Unknown
    }
}
