/*
 * Abstraction for running an action on the user interface thread's dispatcher.
 */
using System;
using System.Windows.Threading;

namespace Tormevo.Clinic.App.Threading {
    public interface IUserInterfaceThreadDispatcherWrapper {
        void Invoke(Action action);
    }
}
