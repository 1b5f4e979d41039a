// Stands for Prism.Events.IEventAggregator (Prism.Core).
namespace Prism.Events
{
    public interface IEventAggregator
    {
        /// <summary>The one event of this type, made on first request.</summary>
        TEventType GetEvent<TEventType>() where TEventType : EventBase, new();
    }
}
