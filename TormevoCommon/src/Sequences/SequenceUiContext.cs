namespace Tormevo.Common.Sequences
{
    /// <summary>
    /// Identifies the view (model) on whose behalf a sequence works, so work started and finished
    /// messages reach the right one.
    /// </summary>
    public class SequenceUiContext
    {
        public string ContextId { get; set; }
    }
}
