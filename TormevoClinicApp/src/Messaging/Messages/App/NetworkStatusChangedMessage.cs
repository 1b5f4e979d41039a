/*
 * Message reporting network connectivity through a settable IsConnected flag, false by default.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class NetworkStatusChangedMessage
    {
         public NetworkStatusChangedMessage()
         {
         }

         public bool IsConnected { get; set; }
    }
}
