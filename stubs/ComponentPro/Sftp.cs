// Stand-in for ComponentPro.Net.Sftp of the commercial ComponentPro library: the transfer is
// handed on to SSH.NET's SftpClient.
using System;
using System.IO;
using ComponentPro.IO;
using Renci.SshNet;

namespace ComponentPro.Net
{
    public class Sftp : IDisposable
    {
        private string _host;
        private int _port;
        private SftpClient _client;

        // SSH.NET needs the credentials to open a session, so the connection opens in Authenticate.
        public void Connect(string host, int port)
        {
            // Only the host and port are stored here, unlike ComponentPro's Sftp, whose Connect
            // reaches the server; a wrong host or port fails only in Authenticate, and IsConnected
            // stays false until then.
            _host = host;
            _port = port;
        }

        public void Authenticate(string username, string password)
        {
            if (_host == null) throw new InvalidOperationException("Connect must be called before Authenticate.");
            _client?.Dispose();
            _client = new SftpClient(_host, _port, username, password);
            _client.Connect();
        }

        public bool IsConnected => _client != null && _client.IsConnected;

        public void Disconnect() => _client?.Disconnect();

        public void UploadFile(string localPath, string remotePath)
        {
            using (var stream = File.OpenRead(localPath))
                Client.UploadFile(stream, remotePath, true);
        }

        public void DownloadFile(string remotePath, string localPath)
        {
            using (var stream = File.Create(localPath))
                Client.DownloadFile(remotePath, stream);
        }

        public void DeleteFile(string remotePath) => Client.DeleteFile(remotePath);

        public bool FileExists(string remotePath) => Client.Exists(remotePath);

        public FileInfoCollection ListDirectory(string remoteDirectory)
        {
            var list = new FileInfoCollection();
            foreach (var f in Client.ListDirectory(remoteDirectory))
                if (f.Name != "." && f.Name != "..") list.Add(new AbstractFileInfo(f.Name));
            return list;
        }

        private SftpClient Client => IsConnected ? _client : throw new InvalidOperationException("Not connected.");

        public void Dispose() => _client?.Dispose();
    }
}
