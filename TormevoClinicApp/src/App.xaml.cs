using Tormevo.Clinic.App.Configuration;
using Tormevo.Clinic.App.Logging;
using Tormevo.Clinic.App.Localization;
using Tormevo.Clinic.App.Mapping;
using Tormevo.Clinic.App.Messaging;
using Tormevo.Clinic.App.Sequences;
using Tormevo.Clinic.App.Sequences.Startup;
using Tormevo.Clinic.App.State.Application;
using Tormevo.Clinic.App.ViewModels.Startup;
using Tormevo.Common.Configuration;
using Tormevo.Common.Localization;
using Tormevo.Common.Logging;
using Tormevo.Common.Sequences;
using Tormevo.Common.WebServices;
using Unity;
using System.Windows;
using CommonServiceLocator;
using Prism.Unity;
using Prism.Ioc;
using AutoMapper;

namespace Tormevo.Clinic.App
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : PrismApplication
    {
        private ILogger logger;
        private IApplicationStateService applicationStateService;

        // Register "services" with the unity container.
        protected override void RegisterTypes(IContainerRegistry containerRegistry)
        {
            // Register the logging factory with the IoC container
            containerRegistry.RegisterSingleton<ILoggerFactory, AppLoggerFactory>();

            // Register the application configuration 
            containerRegistry.RegisterSingleton<IConfigurationManagerFactory, AppConfigurationManagerFactory>();

            // Register the application sequence
            containerRegistry.RegisterSingleton<ISequenceFactory, AppSequenceFactory>();

            // Register the service proxy
            containerRegistry.RegisterSingleton<IServiceFacade, ServiceFacade>();

            // Register an implementation of the messaging service.
            containerRegistry.RegisterSingleton<IMessagingService, PrismEventAggregatorMessagingService>();

            // Register the culture info provider for the (module) application
            containerRegistry.RegisterSingleton<ILocaleProvider, AppLocaleProvider>();

            // Register the resource manager (with the IIoC)
            containerRegistry.RegisterSingleton<IResourceManager, NativeResourceManager>();

            // Register the application's localization provider (with the IoC)
            containerRegistry.RegisterSingleton<ILocalizationProvider, LocalizationProvider>();

            // Register the application's state service
            containerRegistry.RegisterSingleton<IApplicationStateService, ApplicationStateService>();

            // These are transient, so each resolve gives a new instance, unlike the singletons
            // above.
            containerRegistry.Register<ISystemGetVersionSequence, GetSystemVersionSequence>();
            containerRegistry.Register<StartupViewModel>();

            // MainWindow is transient, but CreateShell resolves it only once.
            containerRegistry.Register<MainWindow>();

            // AssertConfigurationIsValid throws during registration if any mapping leaves a
            // destination member unmapped, so a bad profile stops startup instead of failing later
            // at map time.
            var mapperConfig = MappingConfig.Configure();
            mapperConfig.AssertConfigurationIsValid();
            var mapper = mapperConfig.CreateMapper();

            containerRegistry.RegisterInstance<IMapper>(mapper);
        }

        // Quickstart "main"
        protected override Window CreateShell()
        {
            // Prism has finished RegisterTypes and set up the container before CreateShell, so the
            // service locator can resolve registered types here.
            var loggerFactory = ServiceLocator.Current.GetInstance<ILoggerFactory>();
            logger = loggerFactory.Build<App>();

            logger.Log(new LogMessage().ForMethod(nameof(CreateShell))
                .WithDescription("Creating root dependencies"));
            // Resolving the state service here creates the singleton before the shell is built.
            this.applicationStateService = ServiceLocator.Current.GetInstance<IApplicationStateService>();


            logger.Log(new LogMessage().ForMethod(nameof(CreateShell))
                .WithDescription("Creating shell window"));
            return ServiceLocator.Current.GetInstance<MainWindow>();
        }
    }
}
