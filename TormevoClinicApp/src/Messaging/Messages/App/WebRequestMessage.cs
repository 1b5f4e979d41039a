/*
 * Message with a URL and an optional source that is null when omitted; both are fixed at
 * construction.
 */
namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class WebRequestMessage
    {
        private readonly string url;
        private readonly string source;

        public WebRequestMessage(string url, string source = null)
        {
            this.url = url;
            this.source = source;
        }

        public string Url => url;
        public string Source => source;
    }
}
