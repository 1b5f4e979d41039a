// Stand-in for Prism 2's Microsoft.Practices.Composite.Presentation.Events.ThreadOption:
// the thread a subscriber is called on.
namespace Microsoft.Practices.Composite.Presentation.Events
{
    public enum ThreadOption
    {
        /// <summary>The thread that publishes.</summary>
        PublisherThread,
        /// <summary>The UI thread, the one that subscribed (posted through its SynchronizationContext).</summary>
        UIThread,
        /// <summary>A thread-pool thread.</summary>
        BackgroundThread
    }
}
