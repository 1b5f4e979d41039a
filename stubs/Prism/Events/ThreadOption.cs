// Stands for Prism.Events.ThreadOption (Prism.Core): where a subscriber's action runs.
namespace Prism.Events
{
    public enum ThreadOption
    {
        /// <summary>On the thread that publishes, before Publish returns.</summary>
        PublisherThread,
        /// <summary>Posted to the UI thread (the synchronization context the aggregator was made on).</summary>
        UIThread,
        /// <summary>On a thread-pool thread.</summary>
        BackgroundThread
    }
}
