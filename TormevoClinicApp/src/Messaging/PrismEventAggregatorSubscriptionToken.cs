/*
 * Wraps Prism's SubscriptionToken behind the app's token interface; only this assembly can read
 * the inner token back to unsubscribe.
 */
using Prism.Events;

namespace Tormevo.Clinic.App.Messaging
{
    internal class PrismEventAggregatorSubscriptionToken : ISubscriptionToken
    {
        private readonly SubscriptionToken token;

        public PrismEventAggregatorSubscriptionToken(SubscriptionToken token)
        {
            this.token = token;
        }

        internal SubscriptionToken Token => token;
    }
}
