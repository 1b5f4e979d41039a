/*
 * Immutable message telling receivers which stored state to clear: the selected user type, the
 * terms-and-conditions acceptance status, or both. The two flags are independent and fixed at
 * construction, so passing false for both gives a message that asks to clear nothing.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class ClearApplicationStateMessage
    {
        private readonly bool clearSelectUserType;
        private readonly bool clearTermsAndCondttionsAcceptanceStatus;

        public ClearApplicationStateMessage(bool clearSelectUserType, bool clearTermsAndCondttionsAcceptanceStatus)
        {
            this.clearSelectUserType                 = clearSelectUserType;
            this.clearTermsAndCondttionsAcceptanceStatus = clearTermsAndCondttionsAcceptanceStatus;
        }

        public bool ClearSelectUserType                 => clearSelectUserType;
        public bool ClearTermsAndCondttionsAcceptanceStatus => clearTermsAndCondttionsAcceptanceStatus;
    }
}
