// Stands for Prism.Unity.Ioc.UnityContainerExtension: Prism's registry over a Unity container.
using Prism.Ioc;
using Unity;

namespace Prism.Unity
{
    /// <summary>
    /// Hands each registration to the wrapped Unity container and returns itself so calls can
    /// chain.
    /// </summary>
    public class UnityContainerRegistry : IContainerRegistry
    {
        private readonly IUnityContainer container;

        public UnityContainerRegistry(IUnityContainer container)
        {
            this.container = container;
        }

        public IContainerRegistry RegisterSingleton<TFrom, TTo>() where TTo : TFrom
        {
            container.RegisterSingleton<TFrom, TTo>();
            return this;
        }

        public IContainerRegistry Register<TFrom, TTo>() where TTo : TFrom
        {
            container.RegisterType<TFrom, TTo>();
            return this;
        }

        public IContainerRegistry Register<T>()
        {
            container.RegisterType<T>();
            return this;
        }

        public IContainerRegistry RegisterInstance<TInterface>(TInterface instance)
        {
            container.RegisterInstance(instance);
            return this;
        }
    }
}
