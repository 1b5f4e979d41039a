/*
 * Signals that work finished and carries the SequenceUiContext passed in at construction,
 * read-only afterwards.
 */
using Tormevo.Common.Sequences;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class WorkFinishedMessage
    {
        private SequenceUiContext uiContext;

        public WorkFinishedMessage(SequenceUiContext uiContext)
        {
            this.uiContext = uiContext;
        }

        public SequenceUiContext UiContext => uiContext;
    }
}
