/*
 * Drives application startup in response to the application-started message, subscribing to it at
 * construction. It runs the system version check on a pool thread and posts status messages as it
 * goes. A continuation then decides the outcome: an error status if the task faulted or the check
 * failed, otherwise legacy component setup followed by the initialization-completed message. The
 * stopped message is subscribed but ignored, and ApplicationInitializationCompleted always reports
 * false.
 */
using System;
using System.Threading.Tasks;
using Tormevo.Clinic.App.Messaging;
using Tormevo.Clinic.App.Messaging.Messages;
using Tormevo.Clinic.App.Messaging.Messages.App;
using Tormevo.Clinic.App.Sequences.Startup;
using Tormevo.Common.Configuration;
using Tormevo.Common.Logging;
using Tormevo.Common.Sequences;
using Tormevo.Clinic.View;
using Tormevo.Clinic.ViewModel;

namespace Tormevo.Clinic.App.State.Application
{
    internal class ApplicationStateService : IApplicationStateService
    {
        private readonly ISequenceFactory sequenceFactory;
        private readonly IMessagingService messenger;
        private readonly IConfigurationManager configurationManager;
        private readonly ILogger logger;

        /// <summary>
        /// Created once per service instance, so it identifies this application run for as long as
        /// the service lives.
        /// </summary>
        private readonly Guid applicationSessionId = Guid.NewGuid();

        public ApplicationStateService(ISequenceFactory sequenceFactory, IMessagingService messenger, IConfigurationManagerFactory configurationManagerFactory, ILoggerFactory loggerFactory)
        {
            this.sequenceFactory = sequenceFactory;
            this.messenger = messenger;
            this.configurationManager = configurationManagerFactory.Build();
            this.logger = loggerFactory.Build(GetType());

            // Because subscription happens here, the service must exist before
            // ApplicationStartedMessage is sent, or startup never runs.
            SubscribeToEvents();
        }

        public Guid ApplicationSessionId => applicationSessionId;
        public bool ApplicationInitializationCompleted => false;

        private void SubscribeToEvents()
        {
            // Defaults apply: handlers run on the publisher's thread, and with the Prism messenger
            // they are held weakly, so they stop firing if nothing else keeps this service alive.
            messenger.Register<ApplicationStartedMessage>(Handle);
            messenger.Register<ApplicationStoppedMessage>(Handle);
        }

        private void Handle(ApplicationStartedMessage message)
        {
            Startup();
        }

        private void Handle(ApplicationStoppedMessage message)
        {
        }

        private void Startup()
        {
            try
            {
                // Shared by both lambdas: the task body sets it and the continuation reads it,
                // which is ordered because the continuation starts only after the task completes.
                var failed = false;

                // Task.Run unwraps the async lambda, so the task completes only after the awaited
                // sequence finishes. Exceptions inside it fault the task instead of reaching the
                // outer catch.
                Task task = Task.Run(async () =>
                {
                    // Published from the pool thread, so subscribers registered for the publisher
                    // thread also run there.
                    messenger.Send<ApplicationInitializationStatusMessage>(new ApplicationInitializationStatusMessage("Attempting to connect to online services...", ApplicationInitializationStatusMessageLevel.Informational));

                    // Check the system version
                    logger.Log(new LogMessage().ForMethod("Startup").WithDescription("Checking system version"));
                    // Deconstructs into a discarded item, the SequenceResult and the string
                    // output. The version sequence catches its own exceptions, so a service error
                    // appears here as result.Failed, not as a faulted task.
                    var (_, result, version) = await sequenceFactory.BuildAsync<ISystemGetVersionSequence>().ExecuteSequenceAsync().ThenGetOutputAsync<string>().ConfigureAwait(false);
                    if (!result.Failed) messenger.Send<ApplicationInitializationStatusMessage>(new ApplicationInitializationStatusMessage($"Successfully connected to services version {version}", ApplicationInitializationStatusMessageLevel.Informational));
                    failed |= result.Failed;
                });

                task.ContinueWith(t =>
                {
                    var aggregate = t.Exception?.Flatten();

                    // A fault takes precedence over the failed flag. If something outside the
                    // sequence throws, the first branch runs; if the sequence reports failure, the
                    // task completes normally with failed true and the second branch runs.
                    if (t.IsFaulted)
                    {
                        if (aggregate != null) logger.Log(new LogMessage().ForMethod("Startup").WithDescription("An exception occurred during startup").WithException(aggregate));
                        messenger.Send<ApplicationInitializationStatusMessage>(new ApplicationInitializationStatusMessage("An error occurred when starting the application.", ApplicationInitializationStatusMessageLevel.Error));
                    }
                    else if (failed)
                    {
                        messenger.Send<ApplicationInitializationStatusMessage>(new ApplicationInitializationStatusMessage("An error occurred when starting the application.", ApplicationInitializationStatusMessageLevel.Error));
                    }
                    else
                    {
                        logger.Log(new LogMessage().ForMethod("Startup").WithDescription("Initializing legacy system components before loading legacy app window"));
                        try
                        {
                            // Runs only after a successful version check. An exception here sends
                            // the error status and returns early, so the completed message is sent
                            // only when every step succeeded.
                            InitializeLegacyComponents();
                        }
                        catch (Exception ex)
                        {
                            logger.Log(new LogMessage().ForMethod("Startup").WithDescription("An exception occurred during startup").WithException(ex));
                            messenger.Send<ApplicationInitializationStatusMessage>(new ApplicationInitializationStatusMessage("An error occurred when starting the application.", ApplicationInitializationStatusMessageLevel.Error));
                            return;
                        }

                        logger.Log(new LogMessage().ForMethod("Startup").WithDescription("Application initialization completed").WithLevel(LogLevel.Information));
                        messenger.Send<ApplicationInitializationCompletedMessage>(new ApplicationInitializationCompletedMessage());
                    }
                });
            }
            catch (Exception ex)
            {
                // This catch covers only scheduling the task and its continuation; failures inside
                // them are handled in the continuation.
                logger.Log(new LogMessage().ForMethod("Startup").WithDescription("An exception occurred during startup").WithException(ex));
                messenger.Send<ApplicationInitializationStatusMessage>(new ApplicationInitializationStatusMessage("An error occurred when starting the application.", ApplicationInitializationStatusMessageLevel.Error));
                throw;
            }
        }

        private void InitializeLegacyComponents()
        {
            // Replaces the process-wide setting so later ServicePointManager-based connections use
            // TLS 1.2 only. The version check before this ran under whatever setting was already
            // in effect.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12;

            var v2Enabled = RuntimePolicyHelper.LegacyV2RuntimeEnabledSuccessfully;

            // Initialize the DataGrid Context helper that determines which column visisbility based on the new version settings and current preferences
            DataGridContextHelper.InitiateDataGridColumnVisibilityHelper();

            //** Hooking the View Handler to code that need exception handling.   **********
            System.Windows.Application.Current.DispatcherUnhandledException += Application_DispatcherUnhandledException;

            logger.Log(new LogMessage().ForMethod("InitializeLegacyComponents").WithDescription("Instantiating legacy startup view model"));
            // Constructed for its side effects alone; no reference is kept.
            new StartUpVM();

            logger.Log(new LogMessage().ForMethod("InitializeLegacyComponents").WithDescription("Loading system configuration"));
            SystemConfigurationVM.LoadSystemConfigurations();

            logger.Log(new LogMessage().ForMethod("InitializeLegacyComponents").WithDescription("Legacy system component initialization completed succesfully").WithLevel(LogLevel.Information));
        }

        /// <summary>
        /// Forwards unhandled WPF dispatcher exceptions, with sender and arguments unchanged, to
        /// the legacy error view model. It is attached during legacy initialization, so exceptions
        /// raised earlier are not routed here.
        /// </summary>
        private void Application_DispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {
            ErrorVM.HandleApplicationExceptions(sender, e);
        }
    }
}
