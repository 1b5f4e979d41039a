using System;
using System.IO;
using System.IO.Pipes;
using System.Threading.Tasks;

namespace Tormevo.Clinic.App
{
    /// <summary>
    /// Sends messages to a named pipe.
    /// </summary>
    public class PipeClient
    {

        public string PipeName
        { get; set; }



        /// <summary>
        /// Asynchronously converts a message string to a 
        /// UTF8-encoded byte array and sends the resulting 
        /// array across the named pipe to the server process.
        /// </summary>
        ///
        /// <param name="message"></param>
        public async Task SendMessageAsync(string message)
        {
            // The pipe is opened write-only on the local machine ("."), so the server end must
            // create it with an inbound direction under the same PipeName.
            using (var client = new NamedPipeClientStream(
              ".", PipeName, PipeDirection.Out))
            {
                // Wait up to ten seconds for the pipe to become available.
                await client.ConnectAsync(10000);

                // AutoFlush makes each write reach the pipe at once rather than waiting in the
                // writer's buffer.
                var streamToSend = new StreamWriter(client);
                streamToSend.AutoFlush = true;
                // Disposing the writer also disposes the pipe stream, so the outer using only
                // repeats a close that has already happened.
                using (var writer = streamToSend)
                {
                    await writer.WriteLineAsync(message);
                } // The client is flushed and closed here.
            }
        }
    }
}
