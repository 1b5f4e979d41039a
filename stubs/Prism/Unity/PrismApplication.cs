// Stands for Prism.Unity.PrismApplication (Prism.Unity.Wpf): on start-up it builds the Unity
// container, registers Prism's own services, lets the application register its types, sets
// CommonServiceLocator's ServiceLocator.Current, then creates and shows the shell.
using System.Windows;
using CommonServiceLocator;
using Prism.Events;
using Prism.Ioc;
using Unity;

namespace Prism.Unity
{
    public abstract class PrismApplication : Application
    {
        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);

            var container = new UnityContainer();
            var registry = new UnityContainerRegistry(container);
            registry.RegisterSingleton<IEventAggregator, EventAggregator>();

            RegisterTypes(registry);

            var locator = new UnityServiceLocator(container);
            ServiceLocator.SetLocatorProvider(() => locator);

            var shell = CreateShell();
            if (shell != null)
            {
                MainWindow = shell;
                shell.Show();
            }
        }

        protected abstract void RegisterTypes(IContainerRegistry containerRegistry);

        protected abstract Window CreateShell();
    }
}
