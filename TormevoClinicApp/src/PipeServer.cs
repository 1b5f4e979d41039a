using System.IO;
using System.IO.Pipes;
using System.Threading.Tasks;

namespace Tormevo.Clinic.App
{
    /// <summary>
    /// Receives the messages that a <see cref="PipeClient"/> sends to a named pipe.
    /// </summary>
    public class PipeServer
    {
        public string PipeName
        { get; set; }

        /// <summary>
        /// Waits for one client to connect to the pipe and returns the line it sends.
        /// </summary>
        public async Task<string> ReceiveMessageAsync()
        {
            // Inbound on this machine, under the same name as PipeClient, which opens it
            // write-only.
            using (var server = new NamedPipeServerStream(
              PipeName, PipeDirection.In, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous))
            {
                await server.WaitForConnectionAsync();

                using (var reader = new StreamReader(server))
                {
                    return await reader.ReadLineAsync();
                }
            }
        }
    }
}
