namespace Tormevo.Clinic.App.Messaging
{
    /// <summary>
    /// What <see cref="IMessagingService.Register{T}"/> hands back; passing it to Unregister ends
    /// that subscription.
    /// </summary>
    public interface ISubscriptionToken
    {
    }
}
