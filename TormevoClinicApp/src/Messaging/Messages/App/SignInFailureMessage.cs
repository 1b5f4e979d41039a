/*
 * Mutable message with an error text and a sign-in failure reason.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class SignInFailureMessage
    {
        public string ErrorMessage { get; set; }
        public SignInFailureReason SignInFailureReason { get; set; }
    }
}
