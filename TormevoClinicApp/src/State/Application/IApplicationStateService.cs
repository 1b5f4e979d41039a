/*
 * Exposes the current application session's identifier and whether initialization has completed.
 */
using System;

namespace Tormevo.Clinic.App.State.Application {
    public interface IApplicationStateService {
        Guid ApplicationSessionId { get; }

        bool ApplicationInitializationCompleted { get; }
    }
}
