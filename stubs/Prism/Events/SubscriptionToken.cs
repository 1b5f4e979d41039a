// Stands for Prism.Events.SubscriptionToken (Prism.Core): identifies one subscription to an event.
namespace Prism.Events
{
    public sealed class SubscriptionToken
    {
    }
}
