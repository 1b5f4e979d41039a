/*
 * Tests pieces of the start-up path: the start-up view model's reaction to status messages,
 * ApplicationStateService when the legacy start-up fails, the loopback listener that SystemBrowser
 * uses to take the sign-in reply, and a named-pipe round trip. Messages go through real messaging
 * services over fresh Prism event aggregators.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using Duende.IdentityModel.OidcClient.Browser;
using Prism.Events;
using Tormevo.Clinic.App.Configuration;
using Tormevo.Clinic.App.Logging;
using Tormevo.Clinic.App.Messaging;
using Tormevo.Clinic.App.Messaging.Messages;
using Tormevo.Clinic.App.Messaging.Messages.App;
using Tormevo.Clinic.App.Sequences;
using Tormevo.Clinic.App.Sequences.Startup;
using Tormevo.Clinic.App.State.Application;
using Tormevo.Clinic.App.ViewModels.Startup;
using Unity;
using Xunit;

namespace Tormevo.Clinic.App.Tests
{
    public class StartupTests
    {
        [Fact]
        public void Status_messages_set_the_status_and_the_sign_in_buttons()
        {
            // The view model listens on the UI thread, so the aggregator is made under a context;
            // the plain one runs what is posted on the thread pool.
            var previous = SynchronizationContext.Current;
            SynchronizationContext.SetSynchronizationContext(new SynchronizationContext());
            IMessagingService messenger;
            try { messenger = new PrismEventAggregatorMessagingService(new EventAggregator(), new AppLoggerFactory()); }
            finally { SynchronizationContext.SetSynchronizationContext(previous); }
            var viewModel = new StartupViewModel(null, null, null, messenger, new AppLoggerFactory());

            var statusSeen = new ManualResetEventSlim();
            // The test's own UI handler signals when the message has been delivered; the view
            // model's handler is posted separately, so Status is then polled for up to 5 seconds.
            messenger.Register<ApplicationInitializationStatusMessage>(m => statusSeen.Set(), MessageThread.Ui, true);
            messenger.Send(new ApplicationInitializationStatusMessage("Waiting", ApplicationInitializationStatusMessageLevel.Warning));
            Assert.True(statusSeen.Wait(5000));
            SpinWait.SpinUntil(() => viewModel.Status == "Waiting", 5000);

            Assert.Equal("Waiting", viewModel.Status);
            Assert.Equal("Hidden", viewModel.ShowNortariaButton);
            // UseLegacyLogin is true in the test configuration.
            Assert.Equal("Visible", viewModel.ShowButton);
        }

        [Fact]
        public void A_legacy_start_up_that_throws_is_reported_as_an_error()
        {
            var messenger = new PrismEventAggregatorMessagingService(new EventAggregator(), new AppLoggerFactory());
            var container = new UnityContainer();
            // The version check is resolved from this container, so it completes with 7.1 without
            // a server.
            container.RegisterInstance<ISystemGetVersionSequence>(new SequenceTests.VersionSequence("7.1", null));
            var service = new ApplicationStateService(new AppSequenceFactory(container), messenger, new AppConfigurationManagerFactory(), new AppLoggerFactory());
            var error = new ManualResetEventSlim();
            var completed = false;
            // Only an Error-level status sets the event, and the completed message must never
            // arrive.
            messenger.Register<ApplicationInitializationStatusMessage>(m => { if (m.Level == ApplicationInitializationStatusMessageLevel.Error) error.Set(); }, MessageThread.Originating, true);
            messenger.Register<ApplicationInitializationCompletedMessage>(m => completed = true, MessageThread.Originating, true);

            // The version check passes; no WPF application runs here, so the legacy start-up throws.
            messenger.Send(new ApplicationStartedMessage());

            Assert.True(error.Wait(10000));
            Assert.False(completed);
            // Keeps the service reachable until here, since nothing else in the test refers to it
            // after construction.
            GC.KeepAlive(service);
        }

        [Fact]
        public async Task The_sign_in_reply_is_taken_when_the_program_runs_from_another_folder()
        {
            var port = new Uri(VersionCheckServer.FreeLoopbackAddress()).Port;
            var reply = $"http://127.0.0.1:{port}/?code=1&state=2";
            var previous = Environment.CurrentDirectory;
            // The current directory is moved to the temp folder, so the listener must find
            // login_taskbar.png without relying on it; it is restored in finally.
            Environment.CurrentDirectory = Path.GetTempPath();
            try
            {
                // A program that ends at once stands for the browser; the test makes the browser's requests.
                var signIn = new SystemBrowser(port).InvokeAsync(new BrowserOptions("true", reply));
                using (var http = new HttpClient { Timeout = TimeSpan.FromSeconds(10) })
                {
                    // Requesting the reply address is what hands the code and state to the waiting
                    // InvokeAsync; the image request after it is still answered.
                    await http.GetStringAsync(reply);
                    Assert.Equal(HttpStatusCode.OK, (await http.GetAsync($"http://127.0.0.1:{port}/login_taskbar.png")).StatusCode);
                }
                var result = await signIn;

                Assert.Equal(BrowserResultType.Success, result.ResultType);
                // The result's Response is the full reply URL, query included.
                Assert.Equal(reply, result.Response);
            }
            finally
            {
                Environment.CurrentDirectory = previous;
            }
        }

        [Fact]
        public async Task A_sign_in_that_the_browser_never_answers_ends_at_its_timeout()
        {
            var port = new Uri(VersionCheckServer.FreeLoopbackAddress()).Port;
            // Nothing ever requests the end URL, so only the 1-second Timeout can end the sign-in.
            var signIn = new SystemBrowser(port).InvokeAsync(new BrowserOptions("true", $"http://127.0.0.1:{port}/") { Timeout = TimeSpan.FromSeconds(1) });

            // The 30-second delay bounds the test if the timeout never fires.
            Assert.Same(signIn, await Task.WhenAny(signIn, Task.Delay(30000)));
            Assert.Equal(BrowserResultType.Timeout, (await signIn).ResultType);
        }

        [Fact]
        public async Task A_message_sent_by_the_pipe_client_reaches_the_pipe_server()
        {
            // A fresh GUID gives each run its own pipe name.
            var name = "tormevo-test-" + System.Guid.NewGuid().ToString("N");
            // The server starts listening before the client sends, and the receive task is awaited
            // only afterwards.
            var received = new PipeServer { PipeName = name }.ReceiveMessageAsync();

            await new PipeClient { PipeName = name }.SendMessageAsync("tormevo://signin?code=1");

            Assert.Equal("tormevo://signin?code=1", await received);
        }
    }
}
