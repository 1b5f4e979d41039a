/*
 * Completes an interactive sign-in by opening the start URL in the default browser and waiting on
 * a loopback HttpListener for the redirect back. The URL of the first request received is kept as
 * the response; the listener then serves a confirmation page and its image, and the image request
 * ends the loop. Cancellation by the caller or the options timeout stops the listener, which makes
 * the pending wait throw and ends the loop.
 */
using System;
using System.Diagnostics;
using System.Net;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Duende.IdentityModel.OidcClient.Browser;

namespace Tormevo.Clinic.App.Configuration {
    public class SystemBrowser : IBrowser {
        private readonly int _port;

        public SystemBrowser(int port) {
            _port = port;
        }
        public async Task<BrowserResult> InvokeAsync(BrowserOptions options, CancellationToken cancellationToken = default) {
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{_port}/");
            // The listener must be running before the browser opens, or an immediate redirect
            // would find nothing listening.
            listener.Start();

            // Shell execution hands the URL to the default browser rather than treating it as an
            // executable.
            Process.Start(new ProcessStartInfo {
                FileName = options.StartUrl,
                UseShellExecute = true
            });
            string URLvalue = "";
            using CancellationTokenSource waitCts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken);
            // The linked source fires on either the caller's token or the timeout; its
            // registration stops the listener, since GetContextAsync takes no cancellation token.
            waitCts.CancelAfter(options.Timeout);
            using CancellationTokenRegistration stopOnCancel = waitCts.Token.Register(() => listener.Stop());

            while (true) {
                HttpListenerContext context;
                try {
                    context = await listener.GetContextAsync();
                } catch (Exception) when (waitCts.IsCancellationRequested) {
                    // The filter only catches failures after cancellation. A captured URL still
                    // yields success; otherwise the caller's own token decides UserCancel versus
                    // Timeout, so an expired timeout with no request gives Timeout.
                    if (URLvalue.Length > 0)
                        break;
                    return new BrowserResult { ResultType = cancellationToken.IsCancellationRequested ? BrowserResultType.UserCancel : BrowserResultType.Timeout };
                }
                // Only the first request's URL is kept; later page and image requests don't
                // overwrite it.
                if(URLvalue.Length == 0)
                    URLvalue = context.Request.Url.ToString();
                string path = context.Request.Url.AbsolutePath;
                if (path == "/" || path.Equals("/index.html", StringComparison.OrdinalIgnoreCase)) {
                    
                    string responseHtml = "<!DOCTYPE html>\r\n<html lang=\"en\">\r\n<head>\r\n  <meta charset=\"UTF-8\" />\r\n  <title>ExampleID Login Complete</title>\r\n  <style>\r\n    body { font-family: Arial, sans-serif; line-height: 1.5; margin: 2rem; color: #222; }\r\n    h1 { font-size: 1.5rem; margin-bottom: 1rem; }\r\n    p { margin: 0.75rem 0; }\r\n    .note { margin-top: 1rem; }\r\n  </style>\r\n</head>\r\n<body>\r\n  <h1>Your login to ExampleID is complete.</h1>\r\n  <p>Close this window and select the Tormevo icon on your Taskbar:</p>\r\n  <img src=\"/login_taskbar.png\" alt=\"Tormevo Icon\" />\r\n  <p class=\"note\">\r\n    For help with the Tormevo application, please contact the Support Desk at\r\n    555.010.0100, or via email at <a href=\"mailto:support@helpdesk.example\">support@helpdesk.example</a>.\r\n  </p>\r\n</body>\r\n</html>";
                    byte[] buffer = Encoding.UTF8.GetBytes(responseHtml);
                    context.Response.ContentType = "text/html";
                    // Content length is set before writing so the response is not sent chunked.
                    context.Response.ContentLength64 = buffer.Length;
                    await context.Response.OutputStream.WriteAsync(buffer, 0, buffer.Length);
                    context.Response.OutputStream.Close();
                }
                else if (path.Equals("/login_taskbar.png", StringComparison.OrdinalIgnoreCase))
                {
                    // The path is relative to the executable's folder, not the current working
                    // directory.
                    byte[] imgBytes = System.IO.File.ReadAllBytes(System.IO.Path.Combine(AppContext.BaseDirectory, "Resources\\Images\\login_taskbar.png")); 
                    context.Response.ContentType = "image/png";
                    context.Response.ContentLength64 = imgBytes.Length;
                    await context.Response.OutputStream.WriteAsync(imgBytes, 0, imgBytes.Length);
                    context.Response.OutputStream.Close();
                    break; // done
                }
                else
                {
                    // Any other path, such as a browser's favicon request, gets a 404 and the loop
                    // keeps waiting.
                    context.Response.StatusCode = (int)HttpStatusCode.NotFound;
                    byte[] buffer = Encoding.UTF8.GetBytes("Not Found");
                    context.Response.ContentLength64 = buffer.Length;
                    await context.Response.OutputStream.WriteAsync(buffer, 0, buffer.Length);
                    context.Response.OutputStream.Close();
                }
            }
            listener.Stop();
            // A reply reports success; any error carried in the reply URL is left for the caller to
            // parse.
            return new BrowserResult { Response = URLvalue, ResultType = BrowserResultType.Success };
        }
    }
}
