/*
 * Immutable message naming the application view that finished; the view is set once in the
 * constructor and never changes.
 */
using Tormevo.Clinic.App.Navigation;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class ApplicationViewFinishedMessage
    {
        private readonly ApplicationView view;

        public ApplicationViewFinishedMessage(ApplicationView view)
        {
            this.view = view;
        }

        public ApplicationView View => view;
    }
}
