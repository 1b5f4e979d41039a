// Stand-in for Prism 2's EventSubscription, DispatcherEventSubscription and
// BackgroundEventSubscription: one subscriber of a CompositePresentationEvent(Of T), its filter,
// and the thread it is called on.
using System;
using System.Threading;
using Microsoft.Practices.Composite.Events;

namespace Microsoft.Practices.Composite.Presentation.Events
{
    public class EventSubscription<TPayload> : IEventSubscription
    {
        private readonly DelegateReference _action;
        private readonly DelegateReference _filter;

        public EventSubscription(DelegateReference actionReference, DelegateReference filterReference)
        {
            // Unlike Prism, which throws ArgumentException here when a delegate is not an Action
            // or Predicate of TPayload, the stub checks only for null.
            _action = actionReference ?? throw new ArgumentNullException(nameof(actionReference));
            _filter = filterReference ?? throw new ArgumentNullException(nameof(filterReference));
        }

        public Action<TPayload> Action => (Action<TPayload>)_action.Target;

        public Predicate<TPayload> Filter => (Predicate<TPayload>)_filter.Target;

        public SubscriptionToken SubscriptionToken { get; set; }

        public Action<object[]> GetExecutionStrategy()
        {
            var action = Action;
            var filter = Filter;
            if (action == null || filter == null) return null;
            return arguments =>
            {
                var payload = arguments != null && arguments.Length > 0 && arguments[0] != null
                    ? (TPayload)arguments[0]
                    : default(TPayload);
                if (filter(payload)) InvokeAction(action, payload);
            };
        }

        public virtual void InvokeAction(Action<TPayload> action, TPayload argument)
        {
            action(argument);
        }
    }

    /// <summary>Calls the subscriber through the SynchronizationContext of the thread that
    /// subscribed (the WPF dispatcher when a view model subscribes on the UI thread).
    /// With none there, the subscriber runs on the publishing thread.</summary>
    public class DispatcherEventSubscription<TPayload> : EventSubscription<TPayload>
    {
        private readonly SynchronizationContext _context;

        public DispatcherEventSubscription(DelegateReference actionReference, DelegateReference filterReference, SynchronizationContext context)
            : base(actionReference, filterReference)
        {
            _context = context;
        }

        public override void InvokeAction(Action<TPayload> action, TPayload argument)
        {
            // Prism always posts through the dispatcher with BeginInvoke. Here a call already on
            // the context's thread runs at once, inside Publish.
            if (_context == null || _context == SynchronizationContext.Current)
                action(argument);
            else
                _context.Post(_ => action(argument), null);
        }
    }

    public class BackgroundEventSubscription<TPayload> : EventSubscription<TPayload>
    {
        public BackgroundEventSubscription(DelegateReference actionReference, DelegateReference filterReference)
            : base(actionReference, filterReference)
        {
        }

        public override void InvokeAction(Action<TPayload> action, TPayload argument)
        {
            ThreadPool.QueueUserWorkItem(_ => action(argument));
        }
    }
}
