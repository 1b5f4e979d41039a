// Stands for Prism.Ioc.IContainerRegistry (Prism.Core) with the registration calls the App makes
// (in Prism these are extension methods over the Type-based interface).
namespace Prism.Ioc
{
    public interface IContainerRegistry
    {
        /// <summary>One instance of TTo, made on first resolve, for every resolve of TFrom.</summary>
        IContainerRegistry RegisterSingleton<TFrom, TTo>() where TTo : TFrom;

        /// <summary>A new TTo for every resolve of TFrom.</summary>
        IContainerRegistry Register<TFrom, TTo>() where TTo : TFrom;

        /// <summary>A new T for every resolve.</summary>
        IContainerRegistry Register<T>();

        /// <summary>The given instance for every resolve of TInterface.</summary>
        IContainerRegistry RegisterInstance<TInterface>(TInterface instance);
    }
}
