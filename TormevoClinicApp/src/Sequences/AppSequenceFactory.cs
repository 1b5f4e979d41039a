/*
 * Creates sequences by resolving them from the Unity container, so their constructor dependencies
 * are injected. BuildAsync does the same for asynchronous sequences and differs only in its type
 * constraint.
 */
using System.Diagnostics.CodeAnalysis;
using Tormevo.Common.Sequences;
using Unity;

namespace Tormevo.Clinic.App.Sequences
{
    [ExcludeFromCodeCoverage]
    public class AppSequenceFactory : ISequenceFactory
    {
        private IUnityContainer container;

        public AppSequenceFactory(IUnityContainer container)
        {
            this.container = container;
        }

        public T Build<T>() where T : ISequence
        {
            return container.Resolve<T>();
        }

        public T BuildAsync<T>() where T : IAsyncSequence
        {
            return container.Resolve<T>();
        }
    }
}
