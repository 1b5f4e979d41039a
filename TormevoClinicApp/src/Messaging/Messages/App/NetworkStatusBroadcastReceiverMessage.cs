/*
 * Empty message with no fields; its type alone is the signal.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class NetworkStatusBroadcastReceiverMessage
    {
         public NetworkStatusBroadcastReceiverMessage()
         {
         }
    }
}
