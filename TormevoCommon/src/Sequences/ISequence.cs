namespace Tormevo.Common.Sequences
{
    /// <summary>
    /// A unit of application work that an <see cref="ISequenceFactory"/> builds.
    /// </summary>
    public interface ISequence
    {
    }
}
