namespace Tormevo.Common.Sequences
{
    /// <summary>
    /// A sequence that leaves a value behind once it has run; see
    /// <see cref="SequenceExtensions.ThenGetOutputAsync{T}"/>.
    /// </summary>
    public interface ISequenceOutput<out T>
    {
        T Output { get; }
    }
}
