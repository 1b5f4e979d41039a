/*
 * Builds sequences by type; BuildAsync returns an IAsyncSequence itself, not a Task.
 */
namespace Tormevo.Common.Sequences
{
    public interface ISequenceFactory
    {
        T Build<T>() where T : ISequence;

        T BuildAsync<T>() where T : IAsyncSequence;
    }
}
