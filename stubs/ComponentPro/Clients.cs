// Stand-in for ComponentPro.IO client settings (IClient, ConnectClient, PasswordAuthenticateClient)
// of the commercial ComponentPro library: they only carry the endpoint and the credentials.
using System;

namespace ComponentPro.IO
{
    public interface IClient : IDisposable
    {
    }

    public class ConnectClient : IClient
    {
        public ConnectClient(Uri remoteUri, int port)
        {
            Host = remoteUri.Host;
            Port = port;
        }

        public string Host { get; set; }
        public int Port { get; set; }

        public void Dispose()
        {
        }
    }

    public class PasswordAuthenticateClient : IClient
    {
        public PasswordAuthenticateClient(string username, string password)
        {
            Username = username;
            Password = password;
        }

        public string Username { get; set; }
        public string Password { get; set; }

        public void Dispose()
        {
        }
    }
}
