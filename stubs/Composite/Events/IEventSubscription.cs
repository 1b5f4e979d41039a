// Stand-in for Prism 2's Microsoft.Practices.Composite.Events.IEventSubscription.
using System;

namespace Microsoft.Practices.Composite.Events
{
    public interface IEventSubscription
    {
        SubscriptionToken SubscriptionToken { get; set; }

        /// <summary>The action that delivers a publication, or null once the subscriber is gone.</summary>
        Action<object[]> GetExecutionStrategy();
    }
}
