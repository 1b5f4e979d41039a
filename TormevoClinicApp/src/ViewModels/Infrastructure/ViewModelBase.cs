using Tormevo.Clinic.App.Messaging;
using Tormevo.Clinic.App.Messaging.Messages.App;
using Tormevo.Clinic.App.State.Application;
using Tormevo.Clinic.App.Threading;
using Tormevo.Common.Localization;
using Tormevo.Common.Logging;
using Tormevo.Common.Sequences;
using Prism.Mvvm;
using System;
using System.Collections.Generic;

namespace Tormevo.Clinic.App.ViewModels.Infrastructure
{
    /// <summary>
    /// <see cref="ViewModelBase"/> defines the framework level base implementation of a viewmodel.
    /// Common functionality that is shared across derived classes needs to exist here.
    /// </summary>
    public abstract class ViewModelBase : BindableBase
    {
        /// <summary>
        /// Created once per instance. It identifies this view model in UI contexts and data-load
        /// messages.
        /// </summary>
        private readonly Guid identifier = Guid.NewGuid();

        private readonly IApplicationStateService applicationStateService;
        private readonly ILocalizationProvider localizationProvider;
        private readonly IMessagingService messenger;
        private readonly Common.Logging.ILogger logger;
        /// <summary>
        /// Derived classes can keep subscription tokens here. The base class never releases them.
        /// </summary>
        private readonly List<ISubscriptionToken> subscriptionTokens = new List<ISubscriptionToken>();

        private int pendingActions = 0;
        private IUserInterfaceThreadDispatcherWrapper uiWrapper;

        protected ViewModelBase(IApplicationStateService applicationStateService,
            ILocalizationProvider localizationProvider,
            IMessagingService messenger, ILoggerFactory loggerFactory)
        {
            this.applicationStateService = applicationStateService;
            this.localizationProvider = localizationProvider;
            this.messenger = messenger;
            this.logger = loggerFactory.Build(GetType());
        }

        public Guid Identifier => identifier;

        protected IApplicationStateService ApplicationStateService => applicationStateService;

        protected ILocalizationProvider Localize => localizationProvider;

        protected IMessagingService Messenger => messenger;      

        public IUserInterfaceThreadDispatcherWrapper UiWrapper
        {
            get => uiWrapper;
            set => uiWrapper = value;
        }

        protected List<ISubscriptionToken> SubscriptionTokens => subscriptionTokens;

        public bool Busy
        {
            // Busy is true while WorkStarted calls outnumber WorkFinished calls. An extra
            // WorkFinished makes the count negative, and Busy then stays false until the count
            // recovers.
            get { return pendingActions > 0; }
        }

        /// <summary>
        /// Runs specified <paramref ref="action" /> in UI thread.
        /// </summary>
        /// <param name="action">the user code to run in the UI thread</param>
        protected void Ui(Action action)
        {
            // If no UiWrapper has been assigned, the action is silently skipped.
            uiWrapper?.Invoke(action);
        }

        /// <summary>
        /// Allows implementing ViewModels to signal the start of a user
        /// interaction (e.g. - calling the server over the WCF protocol).
        /// The framework will then display wait cursors, as appropriate.
        /// </summary>
        protected void WorkStarted()
        {
            this.pendingActions++;
            RaisePropertyChanged(nameof(Busy));
        }

        /// <summary>
        /// Allows implementing ViewModels to signal the stop of a user
        /// interaction (e.g. - calling the server over the WCF protocol).
        /// The framework will then display wait cursors, as appropriate.
        /// </summary>
        protected void WorkFinished()
        {
            // Each call should pair with an earlier WorkStarted.
            this.pendingActions--;
            RaisePropertyChanged(nameof(Busy));
        }

        /// <summary>
        /// Virtual method designed to allow implementing viewmodels to register with the messaging service.
        /// </summary>
        public virtual void SubscribeToEvents()
        {
        }

        public virtual void UnsubscribeFromEvents()
        {
        }

        protected SequenceUiContext BuildUiContext()
        {
            return new SequenceUiContext
            {
                ContextId = Identifier.ToString()
            };
        }

        /// <summary>
        /// Notifies subscribers about data load completed event. Can specify <paramref name="segmentIdentifier"/>.
        /// </summary>
        /// <param name="segmentIdentifier">Specifies the segment identifier in the view component for
        /// in which the data load completed, defaults to "all".</param>
        /// <param name="successful">specifies whether the data load was successful</param>
        protected void DataLoadCompleted(string segmentIdentifier = "all", bool successful = true)
        {
            // Subscribers can match the message to the sender by its identifier.
            messenger.Send(new ViewModelDataLoadCompleteMessage(identifier, segmentIdentifier, successful));
        }
    }
}
