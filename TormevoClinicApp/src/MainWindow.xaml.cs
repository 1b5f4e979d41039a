using System;
using System.Windows;
using System.Windows.Controls;
using Tormevo.Clinic.App.ViewModels.Startup;
using Tormevo.Clinic.App.Messaging;
using Tormevo.Common.Logging;
using System.Net;
using System.Net.Sockets;
using Duende.IdentityModel.OidcClient;
using System.Configuration;
using Microsoft.Win32;
using Tormevo.Clinic.App.Messaging.Messages.App;
using Tormevo.Clinic.App.Configuration;
using Tormevo.Clinic.App.Messaging.Messages;
using System.Windows.Interop;
using System.Net.NetworkInformation;

namespace Tormevo.Clinic.App
{
    /// <summary>
    /// Handles the display of the application's startup window.
    /// </summary>
    public partial class MainWindow : Window
	{
        private readonly StartupViewModel viewModel;
		private readonly IMessagingService messenger;
		private readonly ILogger logger;

        public OidcClient _oidcClient;
        public static AuthorizeState _state;
        private PipeServer _pipeServer;
        private string _UrlReturned;

        
        /// <summary>
        /// Initializes dependencies and configures the main window.
        /// </summary>
        /// <param name="viewModel">the main view model for the application.</param>
        /// <param name="messenger">Messaging delegation service</param>
        /// <param name="loggerFactory">logger factory for driving logging.</param>
        public MainWindow(StartupViewModel viewModel, IMessagingService messenger, ILoggerFactory loggerFactory)
		{
			// Provide access to the view model (used by the client and test project)
			this.viewModel = viewModel;
			this.messenger = messenger;
			this.logger = loggerFactory.Build(GetType());

            // This is a process-wide WPF setting and must be set before any TextBox is created, so
            // it stays ahead of InitializeComponent.
            FrameworkCompatibilityPreferences.KeepTextBoxDisplaySynchronizedWithTextProperty = false;

            // Configure the window with the application's data context, etc.
            InitializeComponent();
			// ViewModel returns the injected field, so the binding context is the same instance
			// the constructor received.
			DataContext = ViewModel;

			// Subscribe to events
			SubscribeToEvents();

			// Signal completion.
			logger.Log(new LogMessage().ForMethod(nameof(MainWindow))
				.WithLevel(LogLevel.Info)
				.WithDescription("Shell initialization complete"));
			// Subscriptions are made before this message is sent, so handlers that react to
			// startup are already in place.
			this.messenger.Send(new ApplicationStartedMessage());
		}

		/// <summary>
		/// The view model for the startup screen.
		/// </summary>
		public StartupViewModel ViewModel { get => viewModel; }
		
		#region Event subscriptions

		/// <summary>
		/// Registers for events exposed by services used or encapsulated by the application.
		/// </summary>
		private void SubscribeToEvents()
		{
			// Both handlers run on the UI thread because they touch MainFrame and the window.
			this.messenger.Register<ApplicationInitializationCompletedMessage>(Handle, MessageThread.Ui);
			this.messenger.Register<ApplicationInitializationUseNORTARIAMessage>(LaunchNORTARIA, MessageThread.Ui);
        }

		/// <summary>
		/// Handles a notification that the application is finished initializing. 
		/// </summary>
		private void Handle(ApplicationInitializationCompletedMessage message)
        {
			// Load the legacy user control.
			LoadLegacyShell();
		}

        private void LaunchNORTARIA(ApplicationInitializationUseNORTARIAMessage message)
        {
            OnNortariaCommand(message);
        }
        
        /// <summary>
        /// async void: exceptions from here cannot reach a caller, so the catch block below is the
        /// only place that reports login failures.
        /// </summary>
        private async void OnNortariaCommand(object parameter)
        {
            try
            {
                messenger.Send(new ApplicationInitializationStatusMessage("Waiting for NORTARIA Login Credentials....",ApplicationInitializationStatusMessageLevel.Warning));

                // get app settings
                string OidcAuthority = ConfigurationManager.AppSettings["OidcAuthority"];
                string OidcClientId = ConfigurationManager.AppSettings["OidcClientId"];
                string OidcRedirectUri = ConfigurationManager.AppSettings["OidcRedirectUri"];
                int port = new Uri(OidcRedirectUri).Port;

                // SystemBrowser listens on the same port as the redirect URI, so both values have
                // to agree.
                var options = new OidcClientOptions
                {
                    Authority = OidcAuthority,
                    ClientId = OidcClientId,
                    Scope = "openid profile api.full-access offline_access",
                    RedirectUri = OidcRedirectUri,
                    Browser = new SystemBrowser(port),
                    DisablePushedAuthorization = true
                };

                var oidcClient = new OidcClient(options);
                var result = await oidcClient.LoginAsync();

                // A login that returns an error leaves the shell unloaded and only updates the
                // status text.
                if (result.IsError)
                {
                    messenger.Send(new ApplicationInitializationStatusMessage("Error logging in: " + result.ErrorDescription, ApplicationInitializationStatusMessageLevel.Error));
                }
                else
                {

                    // build application properties from user identificatio 
                    foreach (var claim in result.User.Claims)
                    {
                        // Only these four claim types are copied. Others are ignored, and a
                        // repeated claim type overwrites the earlier value.
                        if (claim.Type == "ext_id")
                        {
                            Application.Current.Properties["GUID"] = claim.Value;
                        }
                        else if (claim.Type == "first_name")
                        {
                            Application.Current.Properties["FirstName"] = claim.Value;
                        }
                        else if (claim.Type == "last_name")
                        {
                            Application.Current.Properties["LastName"] = claim.Value;
                        }
                        else if (claim.Type == "email")
                        {
                            Application.Current.Properties["Email"] = claim.Value;
                        }

                    }

                    // Inject legacy shell into window. When the shell already shows (its login view model
                    // read no claims when it was made), a new login view model reads them: one that signed
                    // the user in has navigated on itself, the login view shows only when nobody is signed in.
                    if (MainFrame.Content != null)
                    {
                        var login = new Tormevo.Clinic.ViewModel.LoginVM();
                        if (Tormevo.Model.AppUser.LoggedInUser == null)
                            Tormevo.Clinic.ViewModel.EventAggregatorservice.EventService.GetEvent<Tormevo.Clinic.ViewModel.Events.NavigateEvent>().Publish(
                                new Tormevo.Clinic.ViewModel.NavigationPayload { Destination = "LoginView", DataContext = login });
                    }
                    else
                    {
                        LoadLegacyShell();
                    }
                }
            }
            catch (Exception ex)
            {
                // The status text shows only the exception message. The log entry also carries
                // only the message, not the exception itself.
                messenger.Send(new ApplicationInitializationStatusMessage("Unexpected error: " + ex.Message,ApplicationInitializationStatusMessageLevel.Error));
                logger.Log(new LogMessage().ForMethod(nameof(OnNortariaCommand))
                .WithDescription("Unexpected error: " + ex.Message));
            }
        }

        /// <summary>
        /// Binding to port 0 makes the OS choose a free loopback port. Once the listener stops, the
        /// port is free again and may be taken by another process before it is reused.
        /// </summary>
        private static int GetRandomUnusedPort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>
        /// Loads the legacy user control from a WPF Shell page.
        /// </summary>
        private void LoadLegacyShell()
        {
            try
            {
                logger.Log(new LogMessage().ForMethod(nameof(LoadLegacyShell))
                    .WithDescription("Loading legacy application window into shell"));
                
                // Load the Shell page, and then the legacy shell into the frame.
                MainFrame.Source = new Uri("/Tormevo.Clinic.View;component/Common/Shell/Shell.xaml",
                    UriKind.RelativeOrAbsolute);

                logger.Log(new LogMessage().ForMethod(nameof(LoadLegacyShell))
                    .WithLevel(LogLevel.Info)
                    .WithDescription("Legacy application window loaded into shell"));
            }
            catch (Exception ex)
            {
                // Failures are logged together with the exception and reported through the status
                // message rather than being thrown.
                logger.Log(new LogMessage().ForMethod(nameof(LoadLegacyShell))
                    .WithDescription("An error occurred when trying to load the legacy application window into the shell")
                    .WithException(ex));
				messenger.Send(new ApplicationInitializationStatusMessage("An error occurred when loading the user interface.",
                    ApplicationInitializationStatusMessageLevel.Error));
            }
        }

        #endregion
    }
}
