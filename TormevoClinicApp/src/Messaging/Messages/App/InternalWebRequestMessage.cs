/*
 * Message carrying a URL, a title and a source string, all taken from the constructor and exposed
 * read-only; no argument is checked, so nulls pass through.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class InternalWebRequestMessage
    {
        private string url;
        private string title;
        private string source;

        public InternalWebRequestMessage(string url, string title, string source)
        {
            this.url = url;
            this.title = title;
            this.source = source;
        }

        public string Url => url;
        public string Title => title;
        public string Source => source;
    }
}
