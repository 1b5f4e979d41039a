using System.Threading;
using System.Threading.Tasks;
using Prism.Events;
using Tormevo.Clinic.App.Logging;
using Tormevo.Clinic.App.Messaging;
using Tormevo.Clinic.App.Messaging.Messages;
using Tormevo.Clinic.App.ViewModels.Startup;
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
        public async Task A_message_sent_by_the_pipe_client_reaches_the_pipe_server()
        {
            var name = "tormevo-test-" + System.Guid.NewGuid().ToString("N");
            var received = new PipeServer { PipeName = name }.ReceiveMessageAsync();

            await new PipeClient { PipeName = name }.SendMessageAsync("tormevo://signin?code=1");

            Assert.Equal("tormevo://signin?code=1", await received);
        }
    }
}
