/*
 * Status line emitted during startup: a text plus a severity level that defaults to Informational.
 * The startup service sends Informational for progress and Error for failures. Both values are
 * fixed at construction.
 */
namespace Tormevo.Clinic.App.Messaging.Messages
{
    public class ApplicationInitializationStatusMessage
    {
        private readonly string message;
        private readonly ApplicationInitializationStatusMessageLevel level = ApplicationInitializationStatusMessageLevel.Informational;

        public ApplicationInitializationStatusMessage(string message, ApplicationInitializationStatusMessageLevel level = ApplicationInitializationStatusMessageLevel.Informational)
        {
            this.message = message;
            this.level = level;
        }

        public string Message => message;
        
        public ApplicationInitializationStatusMessageLevel Level => level;
    }
}
