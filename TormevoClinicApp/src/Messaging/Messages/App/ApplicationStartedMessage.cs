/*
 * Empty marker message; receiving it makes the application state service begin startup.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class ApplicationStartedMessage
    {
    }
}
