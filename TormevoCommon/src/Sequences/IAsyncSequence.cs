using System.Threading.Tasks;

namespace Tormevo.Common.Sequences
{
    /// <summary>
    /// A sequence that runs asynchronously and reports how it went in a <see cref="SequenceResult"/>.
    /// </summary>
    public interface IAsyncSequence
    {
        Task<SequenceResult> ExecuteAsync();
    }
}
