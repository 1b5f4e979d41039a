// Stands for Prism.Events.PubSubEvent<TPayload> (Prism.Core): publish a payload to every live
// subscriber, each on the thread it asked for. A subscription made without
// keepSubscriberReferenceAlive holds its action's target weakly: once the subscriber is collected
// the subscription ends by itself.
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Threading.Tasks;

namespace Prism.Events
{
    public class PubSubEvent<TPayload> : EventBase
    {
        private readonly List<Subscription> subscriptions = new List<Subscription>();

        /// <summary>
        /// Prism's PubSubEvent also offers Subscribe overloads with fewer arguments and with a
        /// Predicate filter, plus Contains; the stub has only this three-argument form.
        /// </summary>
        public SubscriptionToken Subscribe(Action<TPayload> action, ThreadOption threadOption, bool keepSubscriberReferenceAlive)
        {
            if (action == null) throw new ArgumentNullException(nameof(action));
            if (threadOption == ThreadOption.UIThread && SynchronizationContext == null)
                throw new InvalidOperationException("To use the UIThread option for subscribing, the EventAggregator must be constructed on the UI thread.");

            var subscription = new Subscription(action, threadOption, keepSubscriberReferenceAlive);
            lock (subscriptions) subscriptions.Add(subscription);
            return subscription.Token;
        }

        public void Unsubscribe(SubscriptionToken token)
        {
            lock (subscriptions) subscriptions.RemoveAll(s => s.Token == token);
        }

        public void Publish(TPayload payload)
        {
            var live = new List<(Action<TPayload>, ThreadOption)>();
            lock (subscriptions)
            {
                foreach (var subscription in subscriptions.ToArray())
                {
                    var action = subscription.GetAction();
                    // A subscription whose subscriber was collected is dropped here.
                    if (action == null) subscriptions.Remove(subscription);
                    else live.Add((action, subscription.ThreadOption));
                }
            }

            foreach (var (action, threadOption) in live)
            {
                switch (threadOption)
                {
                    case ThreadOption.UIThread:
                        SynchronizationContext.Post(_ => action(payload), null);
                        break;
                    case ThreadOption.BackgroundThread:
                        Task.Run(() => action(payload));
                        break;
                    default:
                        action(payload);
                        break;
                }
            }
        }

        private sealed class Subscription
        {
            private readonly Action<TPayload> strongAction;
            private readonly WeakReference weakTarget;
            private readonly MethodInfo method;

            public Subscription(Action<TPayload> action, ThreadOption threadOption, bool keepAlive)
            {
                ThreadOption = threadOption;
                // A static method has no target to hold weakly.
                if (keepAlive || action.Target == null)
                {
                    strongAction = action;
                }
                else
                {
                    weakTarget = new WeakReference(action.Target);
                    method = action.Method;
                }
            }

            /// <summary>
            /// Prism's token is IDisposable and unsubscribes on Dispose. This token carries
            /// nothing, so only Unsubscribe ends the subscription.
            /// </summary>
            public SubscriptionToken Token { get; } = new SubscriptionToken();

            public ThreadOption ThreadOption { get; }

            /// <summary>The action, or null once its target has been collected.</summary>
            public Action<TPayload> GetAction()
            {
                if (strongAction != null) return strongAction;

                var target = weakTarget.Target;
                return target == null ? null : (Action<TPayload>)Delegate.CreateDelegate(typeof(Action<TPayload>), target, method);
            }
        }
    }
}
