// Stand-in for Prism 2's Microsoft.Practices.Composite.Events.SubscriptionToken:
// the handle Subscribe returns, for Contains and Unsubscribe.
namespace Microsoft.Practices.Composite.Events
{
    public class SubscriptionToken
    {
    }
}
