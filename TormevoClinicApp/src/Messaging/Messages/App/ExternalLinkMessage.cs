/*
 * Message carrying a single link string, set at construction and read-only afterwards.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class ExternalLinkMessage
    {
        private string link;

        public ExternalLinkMessage(string link)
        {
            this.link = link;
        }

        public string Link => link;
    }
}
