/*
 * Type-keyed publish/subscribe contract: Register returns the token Unregister expects, and
 * MessageThread selects where handlers are invoked.
 */
namespace Tormevo.Clinic.App.Messaging {
    public interface IMessagingService {
        ISubscriptionToken Register<T>(System.Action<T> action, MessageThread onThread = MessageThread.Originating, bool useStrongReference = false);
        
        void Unregister<T>(ISubscriptionToken token);

        void Send<T>(T message);
    }
    
    public enum MessageThread {
        Originating,
        Background,
        Ui
    }
}
