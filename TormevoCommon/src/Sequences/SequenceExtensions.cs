using System;
using System.Threading.Tasks;

namespace Tormevo.Common.Sequences
{
    /// <summary>
    /// Chains running a sequence and reading its output:
    /// var (_, result, output) = await sequence.ExecuteSequenceAsync().ThenGetOutputAsync&lt;T&gt;();
    /// </summary>
    public static class SequenceExtensions
    {
        public static async Task<(IAsyncSequence Sequence, SequenceResult Result)> ExecuteSequenceAsync(this IAsyncSequence sequence)
        {
            var result = await sequence.ExecuteAsync().ConfigureAwait(false);
            return (sequence, result);
        }

        /// <summary>
        /// Adds the sequence's output to the pair; a sequence without an output of type T is a
        /// programming error and throws InvalidOperationException.
        /// </summary>
        public static async Task<(IAsyncSequence Sequence, SequenceResult Result, T Output)> ThenGetOutputAsync<T>(this Task<(IAsyncSequence Sequence, SequenceResult Result)> execution)
        {
            var (sequence, result) = await execution.ConfigureAwait(false);
            if (!(sequence is ISequenceOutput<T> withOutput))
                throw new InvalidOperationException($"{sequence.GetType().Name} has no output of type {typeof(T).Name}.");

            return (sequence, result, withOutput.Output);
        }
    }
}
