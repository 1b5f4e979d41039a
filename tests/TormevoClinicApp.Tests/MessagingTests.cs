/*
 * Checks the App's messaging service over a Prism event aggregator: delivery, the thread each
 * handler runs on, unsubscribing, and weak against strong subscriptions. NewMessenger gives each
 * test its own aggregator, so subscriptions never leak between tests.
 */
using System;
using System.Threading;
using Prism.Events;
using Tormevo.Clinic.App.Logging;
using Tormevo.Clinic.App.Messaging;
using Tormevo.Clinic.App.Messaging.Messages.App;
using Xunit;

namespace Tormevo.Clinic.App.Tests
{
    public class MessagingTests
    {
        private static IMessagingService NewMessenger() =>
            new PrismEventAggregatorMessagingService(new EventAggregator(), new AppLoggerFactory());

        [Fact]
        public void Send_reaches_a_registered_handler_on_the_sending_thread()
        {
            var messenger = NewMessenger();
            string link = null;
            var thread = -1;
            // Registered strongly, since otherwise the service would hold this capturing lambda
            // only weakly and, as the last test shows, a weakly held handler can be collected
            // before Send.
            messenger.Register<ExternalLinkMessage>(m => { link = m.Link; thread = Environment.CurrentManagedThreadId; }, useStrongReference: true);

            messenger.Send(new ExternalLinkMessage("help"));

            Assert.Equal("help", link);
            Assert.Equal(Environment.CurrentManagedThreadId, thread);
        }

        [Fact]
        public void Handlers_run_on_the_thread_they_registered_for()
        {
            var ui = new RecordingContext();
            IMessagingService messenger;
            var previous = SynchronizationContext.Current;
            // The aggregator is created while this context is current, so handlers registered for
            // the UI thread are posted to it.
            SynchronizationContext.SetSynchronizationContext(ui);
            try { messenger = NewMessenger(); }
            finally { SynchronizationContext.SetSynchronizationContext(previous); }

            var background = new ManualResetEventSlim();
            var backgroundThread = -1;
            var uiCalls = 0;
            // The background handler runs off the test's thread, so the test waits up to 5 seconds
            // for it.
            messenger.Register<ExternalLinkMessage>(m => { backgroundThread = Environment.CurrentManagedThreadId; background.Set(); }, MessageThread.Background, true);
            messenger.Register<ExternalLinkMessage>(m => uiCalls++, MessageThread.Ui, true);

            messenger.Send(new ExternalLinkMessage("x"));

            Assert.True(background.Wait(5000));
            Assert.NotEqual(Environment.CurrentManagedThreadId, backgroundThread);
            // RecordingContext runs each post at once on the posting thread, so the UI handler has
            // already run once when Send returns.
            Assert.Equal(1, ui.Posts);
            Assert.Equal(1, uiCalls);
        }

        [Fact]
        public void Unregister_ends_the_subscription()
        {
            var messenger = NewMessenger();
            var calls = 0;
            // The token from Register is what Unregister takes; only the first Send reaches the
            // handler.
            var token = messenger.Register<ExternalLinkMessage>(m => calls++, useStrongReference: true);

            messenger.Send(new ExternalLinkMessage("a"));
            messenger.Unregister<ExternalLinkMessage>(token);
            messenger.Send(new ExternalLinkMessage("b"));

            Assert.Equal(1, calls);
        }

        [Fact]
        public void A_weak_subscriber_stops_receiving_once_collected_but_a_strong_one_is_kept()
        {
            var messenger = NewMessenger();
            var weak = new Counter();
            var strong = new Counter();
            WeakReference weakSubscriber = null;
            // Subscribers are made on a thread that ends, so no stack of this test holds them.
            var thread = new Thread(() =>
            {
                var subscriber = new Subscriber(weak);
                weakSubscriber = new WeakReference(subscriber);
                // Registered without useStrongReference, so only a weak reference to subscriber
                // remains once the thread ends; the strong registration below keeps its
                // Subscriber, and so its Counter, alive.
                messenger.Register<ExternalLinkMessage>(subscriber.Handle);
                messenger.Register<ExternalLinkMessage>(new Subscriber(strong).Handle, useStrongReference: true);
            });
            thread.Start();
            thread.Join();

            // Collect, finalize and collect again so the weakly held subscriber is gone before
            // Send.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
            messenger.Send(new ExternalLinkMessage("x"));

            Assert.False(weakSubscriber.IsAlive);
            Assert.Equal(0, weak.Count);
            Assert.Equal(1, strong.Count);
        }

        private class Counter
        {
            /// <summary>
            /// A field, not a property, so Handle can pass it by ref to Interlocked.Increment.
            /// </summary>
            public int Count;
        }

        private class Subscriber
        {
            private readonly Counter counter;

            public Subscriber(Counter counter) => this.counter = counter;

            public void Handle(ExternalLinkMessage message) => Interlocked.Increment(ref counter.Count);
        }

        private class RecordingContext : SynchronizationContext
        {
            public int Posts;

            /// <summary>
            /// Counts the post and runs the callback inline instead of queueing it.
            /// </summary>
            public override void Post(SendOrPostCallback d, object state)
            {
                Posts++;
                d(state);
            }
        }
    }
}
