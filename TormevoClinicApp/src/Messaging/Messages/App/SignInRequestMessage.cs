/*
 * Mutable sign-in request holding a username, a password, a client id and a fingerprint sign-in
 * flag.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class SignInRequestMessage
    {
        public string Username { get; set; }
        public string Password { get; set; }
        public string ClientId { get; set; }
        public bool UseFingerprint { get; set; }
    }
}
