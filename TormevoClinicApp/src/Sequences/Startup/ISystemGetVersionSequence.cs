using Tormevo.Common.Sequences;

namespace Tormevo.Clinic.App.Sequences.Startup
{
    /// <summary>
    /// Reads the system version from the versioning service; once run, Output holds it.
    /// </summary>
    public interface ISystemGetVersionSequence : IAsyncSequence, ISequenceOutput<string>
    {
    }
}
