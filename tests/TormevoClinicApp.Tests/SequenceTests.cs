/*
 * Checks the sequence helpers: ExecuteSequenceAsync followed by ThenGetOutputAsync yields a triple
 * whose second item is the SequenceResult and whose third is the output, read at the requested
 * type. VersionSequence lets each test choose success or failure.
 */
using System;
using System.Threading.Tasks;
using Tormevo.Clinic.App.Sequences.Startup;
using Tormevo.Common.Sequences;
using Xunit;

namespace Tormevo.Clinic.App.Tests
{
    public class SequenceTests
    {
        [Fact]
        public async Task A_completed_sequence_hands_back_its_result_and_output()
        {
            var (_, result, version) = await new VersionSequence("7.1", null).ExecuteSequenceAsync().ThenGetOutputAsync<string>();

            Assert.True(result.Completed);
            Assert.False(result.Failed);
            Assert.Equal("7.1", version);
        }

        [Fact]
        public async Task A_failed_sequence_keeps_its_exception()
        {
            var error = new TimeoutException();

            var (_, result, version) = await new VersionSequence(null, error).ExecuteSequenceAsync().ThenGetOutputAsync<string>();

            Assert.True(result.Failed);
            Assert.False(result.Completed);
            Assert.Same(error, result.Exception);
            // On failure Output is never assigned, so the string output comes back null.
            Assert.Null(version);
        }

        [Fact]
        public async Task Asking_for_an_output_of_another_type_throws()
        {
            // Output is a string here, so asking for it as int throws InvalidOperationException.
            await Assert.ThrowsAsync<InvalidOperationException>(() => new VersionSequence("7.1", null).ExecuteSequenceAsync().ThenGetOutputAsync<int>());
        }

        /// <summary>
        /// Folds a failure into its result the way GetSystemVersionSequence does.
        /// </summary>
        internal class VersionSequence : ISystemGetVersionSequence
        {
            private readonly string version;
            private readonly Exception error;

            public VersionSequence(string version, Exception error)
            {
                this.version = version;
                this.error = error;
            }

            public string Output { get; private set; }

            public async Task<SequenceResult> ExecuteAsync()
            {
                var result = new SequenceResult();
                // Yield makes ExecuteAsync return an unfinished task, so the helpers must await
                // it.
                await Task.Yield();
                // FailedWithException records the error on the result; the test expects Failed
                // true, Completed false and the same exception back.
                if (error != null) result.FailedWithException(error);
                else { Output = version; result.Completed = true; }
                return result;
            }
        }
    }
}
