/*
 * Implements the app's messenger on Prism's event aggregator. Each message type T maps to its own
 * PubSubEvent<T>, fetched on demand, so publishers and subscribers only need to agree on the type.
 * Register subscribes an action with a chosen thread option and wraps Prism's token. Unregister
 * unwraps that token, and Send publishes to the current subscribers of T.
 */
using System;
using Tormevo.Common.Logging;
using Tormevo.Common.Reflection;
using Prism.Events;

namespace Tormevo.Clinic.App.Messaging
{
    internal class PrismEventAggregatorMessagingService : IMessagingService
    {
        private readonly IEventAggregator eventAggregator;
        private readonly ILogger logger;

        public PrismEventAggregatorMessagingService(IEventAggregator eventAggregator, ILoggerFactory loggerFactory)
        {
            this.eventAggregator = eventAggregator;
            this.logger = loggerFactory.Build(GetType());
        }


        public ISubscriptionToken Register<T>(Action<T> action, MessageThread onThread = MessageThread.Originating, bool useStrongReference = false) 
        {
            logger.Log(new LogMessage().ForMethod("Register").WithDescription($"Registering event subscription for '{typeof(T).GetTypeName()}'"));

            // Prism holds the action weakly unless useStrongReference is true, so a subscriber
            // that is garbage collected stops receiving messages without unregistering.
            SubscriptionToken subscriptionToken = eventAggregator.GetEvent<PubSubEvent<T>>().Subscribe(action, GetEventAggregatorThreadOption(onThread), useStrongReference);
            return new PrismEventAggregatorSubscriptionToken(subscriptionToken);
        }

        public void Unregister<T>(ISubscriptionToken token)
        {
            logger.Log(new LogMessage().ForMethod("Register").WithDescription($"Unregistering event subscription for '{typeof(T).GetTypeName()}'"));

            // Tokens this service did not create, including null, are ignored without error.
            var prismToken = token as PrismEventAggregatorSubscriptionToken;
            if (prismToken != null)
            {
                eventAggregator.GetEvent<PubSubEvent<T>>().Unsubscribe(prismToken.Token);
            }
        }

        public void Send<T>(T message)
        {
            // Skips building the log message when tracing is off, which keeps Send cheap.
            if (logger.TraceIsEnabled)
            {
                logger.Log(new LogMessage().ForMethod("Send").WithLevel(LogLevel.Diagnostic).WithDescription($"Sending event of type '{typeof(T).GetTypeName()}'"));
            }

            eventAggregator.GetEvent<PubSubEvent<T>>().Publish(message);
        }

        private ThreadOption GetEventAggregatorThreadOption(MessageThread onThread)
        {
            switch (onThread)
            {
                case MessageThread.Originating:
                    return ThreadOption.PublisherThread;

                case MessageThread.Background:
                    return ThreadOption.BackgroundThread;

                case MessageThread.Ui:
                    return ThreadOption.UIThread;

                // Unknown values fall back to the publisher thread, the same as Originating.
                default:
                    return ThreadOption.PublisherThread;
            }
        }
    }
}
