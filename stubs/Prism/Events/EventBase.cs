// Stands for Prism.Events.EventBase (Prism.Core): base of the events an IEventAggregator hands out.
using System.Threading;

namespace Prism.Events
{
    public abstract class EventBase
    {
        /// <summary>Where UIThread subscribers run; set by the aggregator that made the event.</summary>
        public SynchronizationContext SynchronizationContext { get; set; }
    }
}
