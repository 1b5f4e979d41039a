using Tormevo.Clinic.App.Messaging;
using Tormevo.Clinic.App.Messaging.Messages.App;
using Tormevo.Clinic.App.Messaging.Messages;
using Tormevo.Clinic.App.Sequences.Startup;
using Tormevo.Clinic.App.State.Application;
using Tormevo.Clinic.App.ViewModels.Infrastructure;
using Tormevo.Common.Localization;
using Tormevo.Common.Logging;
using Tormevo.Common.Sequences;
using System;
using System.Windows.Input;
using System.Windows;
using System.Configuration;

namespace Tormevo.Clinic.App.ViewModels.Startup
{
    /// <summary>
    /// Main workspace view model for the application.
    /// </summary>
    public class StartupViewModel : ViewModelBase
    {
        private readonly ISequenceFactory sequenceFactory;
        private readonly ILogger logger;

        /// <summary>
        /// These values are the strings "Visible" or "Hidden", which bind directly to Visibility.
        /// </summary>
        private string showNortariaButton;
        private string showButton;
        private string status;

        public StartupViewModel(ISequenceFactory sequenceFactory, IApplicationStateService applicationStateService, 
            ILocalizationProvider localizationProvider, IMessagingService messenger, ILoggerFactory loggerFactory) 
            : base(applicationStateService, localizationProvider, messenger, loggerFactory)
        {
            this.sequenceFactory = sequenceFactory;
            this.logger = loggerFactory.Build(GetType());

            // Set local default properties.
            SetStatus("Starting application...");
            SubscribeToEvents();

            // central check to see whether to use legacy login
            bool showLegacyLogin = Convert.ToBoolean(ConfigurationManager.AppSettings["UseLegacyLogin"]);

            // if useLegacyLogin app setting equals true, then ShowButton value equals visible
            SetShowButton(showLegacyLogin);

            // The legacy and NORTARIA commands can always execute; the pretend command only in debug builds.
            LegacyCommand = new RelayCommand(OnLegacyCommand, CanExecuteMyCommand);
            NortariaCommand = new RelayCommand(OnNortariaCommand, CanExecuteMyCommand);
            PretendCommand = new RelayCommand(OnPretendCommand, CanExecutePretendCommand);
        }

        #region Properties

        /// <summary>
        /// No value is set until a Warning or Notifcation status message arrives, so before that
        /// the binding sees null.
        /// </summary>
        public string ShowNortariaButton
        {
            get => showNortariaButton;
        }
        
        public string ShowButton
        {
            get => showButton;
        }

        public string Status
        {
            get => status;
        }

        #endregion
        #region Commands

        public ICommand LegacyCommand { get; private set; }

        private void OnLegacyCommand(object parameter)
        {
            // send a message ApplicationInitializationCompletedMessage, and the MainWindow handler will
            // invoke the legacy login to load.
            Messenger.Send(new ApplicationInitializationCompletedMessage());
        }

        public ICommand NortariaCommand { get; private set; }

        private void OnNortariaCommand(object parameter)
        {
            // send a message ApplicationInitializationUseNORTARIAMessage, and the MainWindow handler will
            // start the NORTARIA login.
            Messenger.Send(new ApplicationInitializationUseNORTARIAMessage());
        }

        public ICommand PretendCommand { get; private set; }

        private void OnPretendCommand(object parameter)
        {
            if (!CanExecutePretendCommand(parameter))
            {
                return;
            }
            // Sets the same four property keys as the OIDC login, using fixed values, so the
            // legacy shell sees a signed-in user without going through the provider.
            Application.Current.Properties["GUID"] = "6E42E562-B72C-47E2-BB7B-DACE80AE157G";
            Application.Current.Properties["FirstName"] = "Test";
            Application.Current.Properties["LastName"] = "User";
            Application.Current.Properties["Email"] = "test.user@mail.example";
            // send a message ApplicationInitializationCompletedMessage, and the MainWindow handler will
            // invoke the legacy login to load.
            Messenger.Send(new ApplicationInitializationCompletedMessage());
        }

        private bool CanExecuteMyCommand(object parameter)
        {
            return true;
        }

        private bool CanExecutePretendCommand(object parameter)
        {
#if DEBUG
            return true;
#else
            return false;
#endif
        }

        #endregion

        #region Event subscriptions
        
        public override void SubscribeToEvents() 
        {
            // register for status messages
            Messenger.Register<ApplicationInitializationStatusMessage>(Handle, MessageThread.Ui);
        }

        /// <summary>
        /// Sets the status to the message passed via the argument.
        /// </summary>
        private void Handle(ApplicationInitializationStatusMessage message)
        {
            SetStatus(message.Message);

            // A Warning hides the NORTARIA button and a Notifcation shows it. At either level, the
            // legacy button follows the UseLegacyLogin setting again. Other levels leave both
            // buttons as they are.
            if(message.Level == ApplicationInitializationStatusMessageLevel.Warning)
            {
                // central check to see whether to use legacy login
                bool showLegacyLogin = Convert.ToBoolean(ConfigurationManager.AppSettings["UseLegacyLogin"]);

                // if useLegacyLogin app setting equals true, then ShowButton value equals visible
                SetShowButton(showLegacyLogin);
                SetShowNortariaButton(false);
            }
            if (message.Level == ApplicationInitializationStatusMessageLevel.Notifcation)
            {
                // central check to see whether to use legacy login
                bool showLegacyLogin = Convert.ToBoolean(ConfigurationManager.AppSettings["UseLegacyLogin"]);

                // if useLegacyLogin app setting equals true, then ShowButton value equals visible
                SetShowButton(showLegacyLogin);
                SetShowNortariaButton(true);
            }

        }

        #endregion
        #region Private Methods

        private void SetStatus(string message)
        {
            status = message;
            this.RaisePropertyChanged(nameof(Status));
        }

        private void SetShowButton(bool show)
        {
            if (show)
            {
                showButton = ("Visible");
            }
            else
            {
                showButton = ("Hidden");
            }

            this.RaisePropertyChanged(nameof(ShowButton));
        }

        private void SetShowNortariaButton(bool show)
        {
            if (show)
            {
                showNortariaButton = ("Visible");
            }
            else
            {
                showNortariaButton = ("Hidden");
            }

            this.RaisePropertyChanged(nameof(ShowNortariaButton));
        }
        #endregion
    }
}
