/*
 * Categories of sign-in failure, from access denial to generic errors.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App {
    public enum SignInFailureReason {
        AccessDenied,
        InvalidGrant,
        ApiError,
        Error,
        Unknown
    }
}
