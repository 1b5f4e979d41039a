using System;
using System.Windows;

namespace Tormevo.Clinic.App.Threading
{
    /// <summary>
    /// WPF specific implementation of the UI thread wrapper.
    /// </summary>
    class WpfUserInterfaceThreadDispatcherWrapper : IUserInterfaceThreadDispatcherWrapper
    {
        /// <summary>
        /// passes the <paramref name="action"/> to the UI thread dispatcher.
        /// </summary>
        /// <param name="action">A user code handler w/o parameters or returns.</param>
        public void Invoke(Action action)
        {
            // Invoke is synchronous and blocks until the action completes on the UI thread.
            // Application.Current has to exist.
            Application.Current.Dispatcher.Invoke(action);
        }
    }
}
