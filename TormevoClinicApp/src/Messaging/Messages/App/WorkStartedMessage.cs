/*
 * Signals that work started and carries the SequenceUiContext passed in at construction, read-only
 * afterwards.
 */
using Tormevo.Common.Sequences;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class WorkStartedMessage
    {
        private SequenceUiContext uiContext;

        public WorkStartedMessage(SequenceUiContext uiContext)
        {
            this.uiContext = uiContext;
        }

        public SequenceUiContext UiContext => uiContext;
    }
}
